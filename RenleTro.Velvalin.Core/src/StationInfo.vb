' Pairs a station's configuration with its live status and tracks its last activity.
' StationLoggedOn and StationLoggedOff stamp the current local time, record the transaction name
' and flip the status object's IsOnLine flag. LogTransaction only refreshes the last activity, and
' the read-only properties forward to the configuration object.
Imports System.Runtime.Serialization

<DataContract()>
Public Class StationInfo

    <DataMember()>
    Public StnMaster As StationMaster

    <DataMember()>
    Public StnStatus As StationStatus

    <DataMember()>
    Public LastTxTime As DateTime

    <DataMember()>
    Public LastTransaction As String

    <DataMember()>
    Public LoggedOn As DateTime

    <DataMember()>
    Public LoggedOff As DateTime

    Public Sub New(StnMaster As StationMaster, StnStatus As StationStatus)

        Me.StnMaster = StnMaster
        Me.StnStatus = StnStatus

    End Sub

    ''' <summary>
    ''' Requires StnStatus to be non-Nothing because it writes IsOnLine on that object. The change
    ''' is seen by anything else holding the same StationStatus instance.
    ''' </summary>
    Public Sub StationLoggedOn()

        Me.LoggedOn = DateTime.Now
        Me.LastTransaction = "LoggedOn"
        Me.LastTxTime = Me.LoggedOn
        Me.StnStatus.IsOnLine = True

    End Sub

    Public Sub StationLoggedOff()

        Me.LoggedOff = DateTime.Now
        Me.LastTransaction = "LoggedOff"
        Me.LastTxTime = Me.LoggedOff
        Me.StnStatus.IsOnLine = False

    End Sub

    ''' <summary>
    ''' Leaves LoggedOn, LoggedOff and the online flag untouched, so only logon and logoff change
    ''' connection state.
    ''' </summary>
    Public Sub LogTransaction(TransactionType As String)

        Me.LastTxTime = DateTime.Now
        Me.LastTransaction = TransactionType

    End Sub

    ''' <summary>
    ''' Uses the station name as its identity, so two stations with the same name share one
    ''' UniqueID.
    ''' </summary>
    Public ReadOnly Property UniqueID As String
        Get
            Return Me.Name
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me.StnMaster.Name
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return Me.StnMaster.Description
        End Get
    End Property

    Public ReadOnly Property IPAddress As String
        Get
            Return Me.StnMaster.IPAddress
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other forwarding properties, this one tolerates a missing status object and
    ''' reports offline in that case.
    ''' </summary>
    Public ReadOnly Property IsOnLine As Boolean
        Get
            Return Not Me.StnStatus Is Nothing AndAlso Me.StnStatus.IsOnLine
        End Get
    End Property

    Public Overrides Function ToString() As String

        Dim s As String

        s = String.Format("Name: {0}, IPAddress: {1}, IsOnLine: {2}, LastTx: {3}, LastTransaction: {4}, LoggedOn: {5}, LoggedOff: {6}.",
                         Name,
                         IPAddress,
                         IsOnLine.ToString(),
                         LastTxTime.ToString(),
                         LastTransaction,
                         LoggedOn.ToString(),
                         LoggedOff.ToString())

        Return s

    End Function


End Class
