Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Runtime.Serialization

''' <summary>
''' Wraps one VelvalinLabel with an auth token as a data-contract response built on CoreMessage. The
''' token constructor also copies the label's LabelNum into a top-level member, so a reply carries
''' the ticket number twice. The error constructor passes its code and message to the base and sets
''' none of the three members.
''' </summary>
<Serializable, CLSCompliant(False)>
<DataContract> <DebuggerDisplay("{ToString(),nq}")>
Public Class CoreTicketLogResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    Public Sub New(ByVal AuthToken As String, pTicketResponse As VelvalinLabel)
        MyBase.New()
        Me.AuthToken = AuthToken
        Me.TicketResponse = pTicketResponse
        ' The label may be Nothing; both TicketResponse and LabelNum then stay Nothing instead of
        ' the property read failing.
        If pTicketResponse IsNot Nothing Then Me.LabelNum = pTicketResponse.LabelNum
    End Sub

    <DataMember(IsRequired:=True, Order:=0)> Public AuthToken As String
    <DataMember(IsRequired:=False, Order:=1)> Public TicketResponse As VelvalinLabel
    ''' <summary>
    ''' A copy taken once at construction, so changing the label's LabelNum later does not update
    ''' it.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=2)> Public LabelNum As String

End Class

''' <summary>
''' One ticket (label) as printed and logged. Every member is text, so values pass through
''' unparsed.
''' </summary>
<Serializable, DataContract>
Public Class VelvalinLabel

    ''' <summary>
    ''' Sets no defaults, so a new label starts with every member Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The only required label member: a message without it fails to deserialize, while each other
    ''' member may be omitted and reads as Nothing.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)> Public Property LabelNum As String
    <DataMember(IsRequired:=False, Order:=1)> Public Property ItemCode As String
    <DataMember(IsRequired:=False, Order:=2)> Public Property ProductSize As String
    <DataMember(IsRequired:=False, Order:=3)> Public Property LF As String
    <DataMember(IsRequired:=False, Order:=4)> Public Property BF As String
    <DataMember(IsRequired:=False, Order:=5)> Public Property PC As String
    <DataMember(IsRequired:=False, Order:=6)> Public Property Lengths As String
    <DataMember(IsRequired:=False, Order:=7)> Public Property Vendor As String
    <DataMember(IsRequired:=False, Order:=8)> Public Property WorkCenter As String
    <DataMember(IsRequired:=False, Order:=9)> Public Property CountedBy As String
    <DataMember(IsRequired:=False, Order:=10)> Public Property DateField As String
    <DataMember(IsRequired:=False, Order:=11)> Public Property [Type] As String
    <DataMember(IsRequired:=False, Order:=12)> Public Property Ply As String
    ''' <summary>
    ''' "In" or "Out"; TicketLog_GetHighestLabelNum numbers each direction.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=13)> Public Property Direction As String
    <DataMember(IsRequired:=False, Order:=14)> Public Property MachineCenter As String
    <DataMember(IsRequired:=False, Order:=15)> Public Property MachineID As String
    <DataMember(IsRequired:=False, Order:=16)> Public Property Cap As String
    <DataMember(IsRequired:=False, Order:=17)> Public Property Fill As String
    <DataMember(IsRequired:=False, Order:=18)> Public Property NumOfFill As String
    <DataMember(IsRequired:=False, Order:=19)> Public Property Width As String
    <DataMember(IsRequired:=False, Order:=20)> Public Property Grade As String
    <DataMember(IsRequired:=False, Order:=21)> Public Property Thickness As String
    <DataMember(IsRequired:=False, Order:=22)> Public Property Species As String
    ''' <summary>
    ''' The constructor does not create this list, so it is Nothing unless a sender or caller
    ''' supplies one.
    ''' </summary>
    <DataMember(IsRequired:=False, Order:=23)> Public Property FGDetails As List(Of VelvalinFGDetails)

End Class
