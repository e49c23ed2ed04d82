' Returns production runs as a data contract. It holds an auth token plus a list of
' ProductionRunMaster records, or an error code and message through the base constructor. Each
' record describes one run by its machine, center, units, user, material and open and close dates.
' Its parameterless constructor leaves every property at its default.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.Serialization

<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreProductionRunMasterResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' Stores the given list as is; Nothing is accepted because ProductionRunList is optional.
    ''' </summary>
    Public Sub New(ByVal AuthToken As String, pProductionRunList As List(Of ProductionRunMaster))
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.ProductionRunList = pProductionRunList
    End Sub

    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=False, Order:=1)> Public ProductionRunList As List(Of ProductionRunMaster)

End Class

<Serializable, DataContract>
Public Class ProductionRunMaster

    Public Sub New()
        MyBase.New()
    End Sub


    <DataMember(IsRequired:=True, Order:=0)> _
    Public Property RecordId As Long
    <DataMember(IsRequired:=False, Order:=1)> _
    Public Property ProdRun As String
    <DataMember(IsRequired:=True, Order:=2)> _
    Public Property MachineID As String
    <DataMember(IsRequired:=True, Order:=3)> _
    Public Property MachineCenter As String
    <DataMember(IsRequired:=False, Order:=4)> _
    Public Property StationName As String
    <DataMember(IsRequired:=False, Order:=5)> _
    Public Property InboundUnits As String
    <DataMember(IsRequired:=True, Order:=6)> _
    Public Property OutboundUnits As String
    <DataMember(IsRequired:=True, Order:=7)> _
    Public Property User As String
    ''' <summary>
    ''' Required only means the element must be present. Because the property is nullable, the
    ''' element may still arrive empty and read back as Nothing.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=8)> _
    Public Property OpenDate As Date?
    <DataMember(IsRequired:=False, Order:=9)> _
    Public Property CloseDate As Date?
    <DataMember(IsRequired:=False, Order:=10)> _
    Public Property Status As String
    <DataMember(IsRequired:=False, Order:=11)> _
    Public Property InputMaterial As String
    <DataMember(IsRequired:=False, Order:=12)> _
    Public Property OutputMaterial As String
    <DataMember(IsRequired:=False, Order:=13)> _
    Public Property ItemCode As String
    ''' <summary>
    ''' Optional numeric members fall back to 0 when absent, which cannot be told apart from a real
    ''' 0.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=14)> _
    Public Property MaterialAmtRequired As Integer
    <DataMember(IsRequired:=False, Order:=15)> _
    Public Property MaterialUM As String
    <DataMember(IsRequired:=False, Order:=16)> _
    Public Property ProductSize As String
    ''' <summary>
    ''' Unlike the two run dates this is not nullable, so a missing value reads as Date.MinValue.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=17)> _
    Public Property TimeStamp As Date

End Class
