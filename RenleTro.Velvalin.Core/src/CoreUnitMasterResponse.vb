' Returns unit records as a data contract. It holds an auth token plus a list of UnitMaster
' entries, or an error code and message through the base constructor. A UnitMaster can be built
' empty or from a full set of values. The full form also stamps the current time, and RecId is
' left for the caller or the serializer to fill.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.Serialization

<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreUnitMasterResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' The list is kept by reference and may be Nothing, since UnitMasterList is optional.
    ''' </summary>
    Public Sub New(ByVal AuthToken As String, pUnitMasterList As List(Of UnitMaster))
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.UnitMasterList = pUnitMasterList
    End Sub

    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=False, Order:=1)> Public UnitMasterList As List(Of UnitMaster)

End Class

<Serializable, DataContract>
Public Class UnitMaster

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ProdRun As String, InboundUnit As Long, OutboundUnit As Long, UMCost As Decimal, CountedBy As String,
                   UnusedMaterialAmt As Integer, MaterialUM As String, ItemCode As String, Lengths As Integer, OutputProcess As String,
                   Vendor As String, PO_Nbr As String)
        MyBase.New()
        Me.ProdRun = ProdRun
        ' InboundUnit and OutboundUnit arrive as Long but the properties are String, so each
        ' number is converted to its text; for example, 1042 becomes "1042".
        Me.InboundUnit = InboundUnit
        Me.OutboundUnit = OutboundUnit
        Me.UMCost = UMCost
        Me.CountedBy = CountedBy
        Me.UnusedMaterialAmt = UnusedMaterialAmt
        Me.MaterialUM = MaterialUM
        Me.ItemCode = ItemCode
        Me.Lengths = Lengths
        Me.OutputProcess = OutputProcess
        Me.Vendor = Vendor
        Me.PO_Nbr = PO_Nbr
        ' Now is local time, so the stamp reflects the clock and time zone of the machine that
        ' builds the entry.
        Me.TimeStamp = Now
    End Sub

    ''' <summary>
    ''' Not set by the full constructor, so it stays 0 until assigned.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)> _
    Public Property RecId As Long
    <DataMember(IsRequired:=True, Order:=1)> _
    Public Property ProdRun As String
    <DataMember(IsRequired:=True, Order:=2)> _
    Public Property InboundUnit As String
    <DataMember(IsRequired:=True, Order:=3)> _
    Public Property OutboundUnit As String
    <DataMember(IsRequired:=True, Order:=4)> _
    Public Property UMCost As Decimal
    <DataMember(IsRequired:=False, Order:=5)> _
    Public Property CountedBy As String
    <DataMember(IsRequired:=False, Order:=6)> _
    Public Property UnusedMaterialAmt As Integer
    <DataMember(IsRequired:=False, Order:=7)> _
    Public Property MaterialUM As String
    <DataMember(IsRequired:=False, Order:=8)> _
    Public Property ItemCode As String
    <DataMember(IsRequired:=False, Order:=9)> _
    Public Property Lengths As Integer
    <DataMember(IsRequired:=False, Order:=10)> _
    Public Property OutputProcess As String
    <DataMember(IsRequired:=False, Order:=11)> _
    Public Property Vendor As String
    <DataMember(IsRequired:=False, Order:=12)> _
    Public Property PO_Nbr As String
    <DataMember(IsRequired:=True, Order:=13)> _
    Public Property TimeStamp As Date


End Class
