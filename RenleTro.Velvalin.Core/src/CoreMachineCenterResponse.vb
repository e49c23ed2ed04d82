' Returns machine centers as a data contract. It holds an auth token plus a list of MachineCenter
' records, or an error code and message through the base constructor. Each record names a center
' by CenterCode. Its boolean flags and unit strings say which production values that center asks
' for.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.Serialization

<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreMachineCenterResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' The given list is stored by reference, so later changes to it show through
    ''' MachineCenterList.
    ''' </summary>
    Public Sub New(ByVal AuthToken As String, pMachineCenterList As List(Of MachineCenter))
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.MachineCenterList = pMachineCenterList
    End Sub

    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=False, Order:=1)> Public MachineCenterList As List(Of MachineCenter)

End Class

<Serializable, DataContract>
Public Class MachineCenter
    <DataMember(IsRequired:=True, Order:=0)> Public RecordId As Integer
    <DataMember(IsRequired:=True, Order:=1)> Public CenterCode As String
    ''' <summary>
    ''' The center's name, as its callers read it; the same value as CenterCode.
    ''' </summary>
    Public Property MachineCenter As String
        Get
            ' Not a DataMember, so it is never serialized itself and reaches the wire only through
            ' CenterCode.
            Return CenterCode
        End Get
        Set(value As String)
            CenterCode = value
        End Set
    End Property
    <DataMember(IsRequired:=True, Order:=2)> Public MachineIDRequired As Boolean
    <DataMember(IsRequired:=True, Order:=3)> Public RunNumberRequired As Boolean
    <DataMember(IsRequired:=True, Order:=4)> Public StartTimeRequired As Boolean
    <DataMember(IsRequired:=True, Order:=5)> Public EndTimeRequired As Boolean
    <DataMember(IsRequired:=True, Order:=6)> Public ThicknessRequired As Boolean
    <DataMember(IsRequired:=True, Order:=7)> Public SpeciesRequired As Boolean
    <DataMember(IsRequired:=True, Order:=8)> Public GradeRequired As Boolean
    <DataMember(IsRequired:=True, Order:=9)> Public InputQuantityUnit As String
    <DataMember(IsRequired:=True, Order:=10)> Public OutputQuantityUnit As String
    <DataMember(IsRequired:=True, Order:=11)> Public GlueUpRatioRequired As Boolean
    <DataMember(IsRequired:=True, Order:=12)> Public OutputProductRequired As Boolean
    <DataMember(IsRequired:=True, Order:=13)> Public YieldRequired As Boolean
    ''' <summary>
    ''' The last three members are optional. When they are absent from incoming data they keep their
    ''' defaults: Nothing for the strings and False for WidthRequired.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=14)> Public Comment As String
    <DataMember(IsRequired:=False, Order:=15)> Public WidthRequired As Boolean
    <DataMember(IsRequired:=False, Order:=16)> Public ItemCodes As String


    ''' <summary>
    ''' Sets nothing, so every flag starts False and every string starts as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub
End Class
