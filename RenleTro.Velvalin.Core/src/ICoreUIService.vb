' Defines the duplex WCF contract a UI client uses to list and edit stations, read service
' statuses and manage table master records, with ICoreUIServiceEvents carrying station and
' service-state notifications back to the client. Unlike ICoreService, no operation here takes an
' AuthToken, and results come back as Boolean flags or plain lists rather than response objects.
Imports System.ServiceModel

<ServiceContract(CallbackContract:=GetType(ICoreUIServiceEvents))>
Public Interface ICoreUIService
    ' Subscriptions
    <OperationContract> Function GetVersion() As String
    <OperationContract> Sub Subscribe()
    <OperationContract> Sub Unsubscribe()
    <OperationContract> Function GetAllStations() As List(Of StationInfo)
    <OperationContract> Function UpdateStationList() As Boolean

    ' Status & Config
    <OperationContract> Function GetServiceStatuses() As List(Of ServiceStatus)
    <OperationContract> Function GetStationList() As List(Of StationMaster)
    <OperationContract> Function UpdateStation(ByVal StnMaster As StationMaster) As Boolean
    <OperationContract> Function InsertStation(ByVal StnMaster As StationMaster) As Boolean
    <OperationContract> Function DeleteStation(ByVal LineNumber As String) As Boolean

    ' TableMaster
    <OperationContract> Function TableMaster_Insert(ByVal pTableMaster As TableMaster) As Boolean
    <OperationContract> Function TableMaster_Update(ByVal pTableMaster As TableMaster) As Boolean
    <OperationContract> Function TableMaster_GetByRecordId(ByVal RecordId As Integer) As List(Of TableMaster)
    <OperationContract> Function TableMaster_GetByTableName(ByVal TableName As String) As List(Of TableMaster)
    <OperationContract> Function TableMaster_GetAll() As List(Of TableMaster)
End Interface

Public Interface ICoreUIServiceEvents
    ''' <summary>
    ''' Both callbacks are one-way, so the server sends them without waiting for the client to
    ''' finish handling them.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub StationChanged(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)
    <OperationContract(IsOneWay:=True)> Sub ServiceStateChanged(ByVal DBStatus As ServiceStatus)
End Interface

''' <summary>
''' These delegates match the two callback signatures, so a client can relay received events to its
''' own handlers.
''' </summary>
Public Delegate Sub ServiceStateChangedDelegate(ByVal Status As ServiceStatus)
Public Delegate Sub StationChangedDelegate(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)

Public Enum StationEventType
    Added = 0
    ConnectionStatusChanged = 1
    Modified = 2
    Removed = 3
    StatusChanged = 4
    ErrorStateChanged = 5
End Enum
