' Snapshot of a station's uptime and its online, enabled and running flags, exchanged as a data
' contract. Copy and Reset overwrite the values in place, so every holder of the same instance
' sees the change. Compare, CompareTo and the equality operators give value equality over all four
' members.
Imports System.Runtime.Serialization

<Serializable()>
<DebuggerDisplay("{ToString(),nq}")>
<DataContract()>
Public Class StationStatus

    <DataMember(Order:=0)>
    Public UpTime As TimeSpan

    ''' <summary>
    ''' True when the station is online
    ''' </summary>
    <DataMember(Order:=1)>
    Public IsOnLine As Boolean

    <DataMember(Order:=2)>
    Public IsEnabled As Boolean

    <DataMember(Order:=3)>
    Public IsRunning As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Marks the station online whatever the arguments are.
    ''' </summary>
    Public Sub New(UpTime As TimeSpan, IsEnabled As Boolean, IsRunning As Boolean)
        Me.New()
        Me.UpTime = UpTime
        Me.IsOnLine = True
        Me.IsEnabled = IsEnabled
        Me.IsRunning = IsRunning
    End Sub

    ''' <summary>
    ''' Copies the values into this instance instead of replacing the reference; the argument must
    ''' be non-Nothing.
    ''' </summary>
    Public Sub Copy(StnStatus As StationStatus)

        Me.UpTime = StnStatus.UpTime
        Me.IsOnLine = StnStatus.IsOnLine
        Me.IsEnabled = StnStatus.IsEnabled
        Me.IsRunning = StnStatus.IsRunning

    End Sub

    Public Sub Reset()

        Me.UpTime = TimeSpan.Zero
        Me.IsOnLine = False
        Me.IsEnabled = False
        Me.IsRunning = False

    End Sub

    ''' <summary>
    ''' UpTime is left out of the text, so two statuses that print alike can still differ under
    ''' Compare.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return String.Format("IsOnLine: {0}, IsEnabled: {1}, IsRunning: {2}.",
                             If(IsOnLine, "True", "False"),
                             If(IsEnabled, "True", "False"),
                             If(IsRunning, "True", "False")
                             )

    End Function

    ''' <summary>
    ''' Unlike ToString, this includes UpTime, so statuses that differ only in uptime are unequal.
    ''' Both arguments must be non-Nothing.
    ''' </summary>
    Public Shared Function Compare(ss1 As StationStatus, ss2 As StationStatus) As Boolean

        Return ss1.UpTime = ss2.UpTime _
            And ss1.IsOnLine = ss2.IsOnLine _
            And ss1.IsEnabled = ss2.IsEnabled _
            And ss1.IsRunning = ss2.IsRunning

    End Function

    Public Function CompareTo(StnStatus As StationStatus) As Boolean

        Return StationStatus.Compare(Me, StnStatus)

    End Function

    Public Shared Operator =(ss1 As StationStatus, ss2 As StationStatus) As Boolean

        Return ss1.CompareTo(ss2)

    End Operator

    Public Shared Operator <>(ss1 As StationStatus, ss2 As StationStatus) As Boolean

        Return Not (ss1.CompareTo(ss2))

    End Operator

End Class
