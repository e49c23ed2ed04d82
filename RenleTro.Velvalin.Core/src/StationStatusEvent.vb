''' <summary>
''' Contains information about an change in the station's state.
''' </summary>

Public Class StationStatusEvent

    Public Timestamp As Date
    Public StnMaster As StationMaster
    Public NewStatus As StationStatus
    Public IsOnLineChanged As Boolean
    Public IsEnabledChanged As Boolean
    Public IsRunningChanged As Boolean
    ''' <summary>
    ''' No constructor sets this flag, so callers must assign it; AnyStateChanges includes it.
    ''' </summary>
    Public ReaderOnLineChanged As Boolean

    Public Sub New()
        ' Stamped with local time at construction; the other constructors reach this one through
        ' chaining.
        Timestamp = DateTime.Now
    End Sub

    Public Sub New(StnConfig As StationMaster)
        Me.New()
        Me.StnMaster = StnConfig
    End Sub

    ''' <summary>
    ''' NewStatus keeps the argument as passed, possibly Nothing. Only the comparison substitutes a
    ''' default StationStatus, with all flags False, for a missing side. For example, an old status
    ''' of Nothing and a new one that is online give IsOnLineChanged True.
    ''' </summary>
    Public Sub New(StnConfig As StationMaster, OldStnStatus As StationStatus, NewStnStatus As StationStatus)
        Me.New(StnConfig)

        Me.NewStatus = NewStnStatus

        If OldStnStatus Is Nothing Then
            OldStnStatus = New StationStatus()
        End If

        If NewStnStatus Is Nothing Then
            NewStnStatus = New StationStatus()
        End If


        IsOnLineChanged = Not (OldStnStatus.IsOnLine = NewStnStatus.IsOnLine)
        IsEnabledChanged = Not (OldStnStatus.IsEnabled = NewStnStatus.IsEnabled)
        IsRunningChanged = Not (OldStnStatus.IsRunning = NewStnStatus.IsRunning)

    End Sub

    Public Function AnyStateChanges() As Boolean

        Return IsOnLineChanged OrElse IsEnabledChanged OrElse IsRunningChanged OrElse ReaderOnLineChanged

    End Function


End Class
