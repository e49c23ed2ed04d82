''' <summary>
''' Receives the service's duplex callbacks and re-raises them as Shared events, so listeners get
''' state and station changes without holding the handler instance kept by the InstanceContext.
''' </summary>
Public Class CoreUICallbackHandler : Implements ICoreUIServiceEvents

  Sub ServiceStateChanged(DBStatus As ServiceStatus) Implements ICoreUIServiceEvents.ServiceStateChanged
    RaiseEvent ServiceStateStateChanged(DBStatus)
  End Sub

  Public Shared Event ServiceStateStateChanged As ServiceStateChangedDelegate

  Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo) Implements ICoreUIServiceEvents.StationChanged
    RaiseEvent StationEvent(EventType, StnInfo)
  End Sub

  Public Shared Event StationEvent As StationChangedDelegate

End Class
