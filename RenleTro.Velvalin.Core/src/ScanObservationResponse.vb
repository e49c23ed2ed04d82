' Reply to a scan observation, carrying an outcome and message plus descriptive fields for the
' scanned item. When the request failed it carries the inherited error code and message instead.
' ToString picks between the two forms using the inherited IsError flag.
Imports System
Imports System.Runtime.Serialization

<Serializable()>
<DebuggerDisplay("{ToString(),nq}")>
<CLSCompliant(False)>
<DataContract()>
Public Class ScanObservationResponse
    Inherits CoreMessage

    ''' <summary>
    ''' Every member is marked IsRequired, so a DataContractSerializer rejects an incoming message
    ''' that omits any of them. Error replies built with the two-argument constructor still write
    ''' these members with their default values.
    ''' </summary>
    <DataMember(IsRequired:=True, Order:=0)>
    Public Outcome As String

    <DataMember(IsRequired:=True, Order:=1)>
    Public Message As String

    <DataMember(IsRequired:=True, Order:=2)>
    Public SeriesString As String

    <DataMember(IsRequired:=True, Order:=3)>
    Public Buggy As Int32

    <DataMember(IsRequired:=True, Order:=4)>
    Public Slot As Int32

    <DataMember(IsRequired:=True, Order:=5)>
    Public Series As String

    <DataMember(IsRequired:=True, Order:=6)>
    Public Finish As String

    <DataMember(IsRequired:=True, Order:=7)>
    Public DoorStyle As String

    <DataMember(IsRequired:=True, Order:=8)>
    Public Species As String

    <DataMember(IsRequired:=True, Order:=9)>
    Public Hinge As String

    <DataMember(IsRequired:=True, Order:=10)>
    Public KDAUF As String

    <DataMember(IsRequired:=True, Order:=11)>
    Public KDPOS As Int32

    <DataMember(IsRequired:=True, Order:=12)>
    Public Rueck As Int32

    <DataMember(IsRequired:=True, Order:=13)>
    Public BDTER As Date

    <DataMember(IsRequired:=True, Order:=14)>
    Public SeqNo As String

    <DataMember(IsRequired:=True, Order:=15)>
    Public MATNR As String

    Public Sub New()

    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' When IsError is set, only the error code and message are shown and the data fields are not
    ''' printed.
    ''' </summary>
    Public Overrides Function ToString() As String

        If Me.IsError Then

            Return String.Format("ErrCode: {0}, ErrMsg: {1}",
                                 Me.ErrCode,
                                 Me.ErrMsg
                                 )

        End If

        ' BDTER is written as eight digits, a four-digit year followed by a two-digit month and a
        ' two-digit day, whatever the date settings of the current culture.
        Return String.Format("Outcome: {0}, Message: {1}, SeriesString: {2},Buggy: {3}, Slot: {4}, Series: {5}, Finish: {6}, DoorStyle: {7}, Species: {8}, Hinge: {9}, KDAUF {10}, KDPOS: {11}, Rueck: {12}, BDTER: {13}, SeqNo{14}, MATNR: {15}",
                             Me.Outcome,
                             Me.Message,
                             Me.SeriesString,
                             Me.Buggy.ToString(),
                             Me.Slot.ToString(),
                             Me.Series,
                             Me.Finish,
                             Me.DoorStyle,
                             Me.Species,
                             Me.Hinge,
                             Me.KDAUF,
                             Me.KDPOS.ToString(),
                             Me.Rueck.ToString(),
                             Me.BDTER.ToString("yyyyMMdd"),
                             Me.SeqNo,
                             Me.MATNR
                             )


    End Function


End Class
