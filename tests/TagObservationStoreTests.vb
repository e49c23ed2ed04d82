Imports RenleTro.Velvalin.Core
Imports TagObservationStorage

Public Class TagObservationStoreTests

    Private Shared Function NewObs(epc As String, antenna As Integer) As Observation
        Return New Observation With {.ObservationTime = New Date(2026, 1, 2, 3, 4, 5), .SerializedTID = epc,
            .StationName = "Station1", .Portal = "P1", .Antenna = antenna, .ObsType = Observation.ObservationType.ItemAdded,
            .UserId = "op", .ErrorCode = 7, .Code1 = "c1"}
    End Function

    <Fact>
    Public Sub KeepsObservationsAcrossRestartAndRemovesOldestFirst()
        ' A unique folder under the temp path keeps runs from seeing each other's stored
        ' observations.
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "obsstore_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim store As New TagObservationStore(folder)
        store.Initialize()
        Assert.True(store.IsEmpty)
        store.AddObservation(NewObs("EPC-1", 1))
        store.AddObservation(NewObs("EPC-2", 2))
        Assert.True(store.ContainsTag("EPC-2"))
        Assert.False(store.ContainsTag("EPC-3"))
        ' Closing and opening a new store on the same folder proves both observations persist.
        store.Close()

        Dim reopened As New TagObservationStore(folder)
        reopened.Initialize()
        Assert.Equal(2, reopened.PendingCount)
        ' The open signal is set while observations are pending.
        Assert.True(reopened.GetOpenSignal.WaitOne(0))

        Dim key As Integer, obs As Observation = Nothing
        ' The oldest observation comes out first, with its fields intact; removing it by key
        ' leaves one.
        Assert.True(reopened.TryGetObservation(key, obs))
        Assert.Equal("EPC-1", obs.SerializedTID)
        Assert.Equal(1, obs.Antenna)
        Assert.Equal("Station1", obs.StationName)
        Assert.Equal(New Date(2026, 1, 2, 3, 4, 5), obs.ObservationTime)
        reopened.RemoveObservation(key)
        Assert.Equal(1, reopened.PendingCount)

        Assert.True(reopened.TryGetObservation(key, obs))
        Assert.Equal("EPC-2", obs.SerializedTID)
        reopened.RemoveObservation(key)
        Assert.True(reopened.IsEmpty)
        ' Once the store is empty the signal is reset, and TryGetObservation returns False.
        Assert.False(reopened.GetOpenSignal.WaitOne(0))
        Assert.False(reopened.TryGetObservation(key, obs))
        reopened.Close()
    End Sub

End Class
