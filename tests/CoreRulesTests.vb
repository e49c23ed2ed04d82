Imports RenleTro.Velvalin.Core

Public Class CoreRulesTests

    <Fact>
    Public Sub TransferErrorsStartAtErrMsg()
        Dim ok As New CoreResponse()
        Assert.False(ok.IsError)
        Dim noRecord As New CoreResponse(ErrorCode.DBNoRecord, "none")
        Assert.True(noRecord.IsError)
        ' DBNoRecord counts as an error but not as a transfer error; ErrMsg and Unknown are
        ' transfer errors, while CredentialsRequired is not.
        Assert.False(noRecord.IsTxError)
        Assert.False(New CoreResponse(ErrorCode.CredentialsRequired, "").IsTxError)
        Assert.True(New CoreResponse(ErrorCode.ErrMsg, "").IsTxError)
        Assert.True(New CoreResponse(ErrorCode.Unknown, "").IsTxError)
    End Sub

    <Fact>
    Public Sub StationStatusEventFlagsOnlyWhatChanged()
        Dim offline As New StationStatus()
        ' Against the default status, this one differs in being online and in running, but not in
        ' being enabled.
        Dim running As New StationStatus(TimeSpan.Zero, False, True)
        Dim ev As New StationStatusEvent(New StationMaster("S1", "", "127.0.0.1"), offline, running)
        Assert.True(ev.IsOnLineChanged)
        Assert.False(ev.IsEnabledChanged)
        Assert.True(ev.IsRunningChanged)
        Assert.True(ev.AnyStateChanges())
        ' A missing old status compares as offline, so Nothing against offline changes nothing.
        Assert.False(New StationStatusEvent(Nothing, Nothing, New StationStatus()).AnyStateChanges())
    End Sub

    <Fact>
    Public Sub ObservationTypeNamesRoundTrip()
        Dim obs As New Observation()
        ' Every enum value must survive conversion to its name and back again; a name that matches
        ' no value falls back to Unknown.
        For Each t As Observation.ObservationType In [Enum].GetValues(GetType(Observation.ObservationType))
            obs.SetObsType(Observation.ObservationTypeToString(t))
            Assert.Equal(t, obs.ObsType)
        Next
        obs.SetObsType("Bogus")
        Assert.Equal(Observation.ObservationType.Unknown, obs.ObsType)
    End Sub

End Class
