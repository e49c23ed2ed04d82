' Typed duplex WCF proxy for the UI service. Each operation forwards straight to Channel and
' returns the service's answer unchanged, while the InstanceContext passed at construction
' receives the service's callbacks. Abort and Close are shadowed rather than overridden, so the
' replacements run only when the caller holds the object typed as CoreUIClient, as
' CoreUIClientControl does.
Imports System.ServiceModel

Public Class CoreUIClient : Inherits DuplexClientBase(Of ICoreUIService)
  Implements ICoreUIService

  Public Sub New(callbackInstance As InstanceContext)
    MyBase.New(callbackInstance)
  End Sub
  Public Sub New(callbackInstance As InstanceContext, endpointConfigurationName As String)
    MyBase.New(callbackInstance, endpointConfigurationName)
  End Sub
  Public Sub New(callbackInstance As InstanceContext, endpointConfigurationName As String, remoteAddress As String)
    MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
  End Sub
  Public Sub New(callbackInstance As InstanceContext, endpointConfigurationName As String, remoteAddress As EndpointAddress)
    MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
  End Sub

  Public Sub New(callbackInstance As InstanceContext, binding As System.ServiceModel.Channels.Binding, remoteAddress As EndpointAddress)
    MyBase.New(callbackInstance, binding, remoteAddress)
  End Sub

  Public Sub Subscribe() Implements ICoreUIService.Subscribe
    ' As the first call on a newly created proxy, this also opens the channel, and that is how
    ' CoreUIClientControl connects.
    Channel.Subscribe()
  End Sub
  Public Sub Unsubscribe() Implements ICoreUIService.Unsubscribe
    Channel.Unsubscribe()
  End Sub

  ''' <summary>
  ''' See DuplexChannel: under Mono an abort never throws and Close does not wait a minute.
  ''' </summary>
  Public Shadows Sub Abort()
    ' The base Abort is passed as a delegate, so the helper decides how and whether it runs.
    AbortQuietly(AddressOf MyBase.Abort)
  End Sub

  Public Shadows Sub Close()
    ' The ordinary base Close runs only when CloseOnMono returns False; the helper is given the
    ' base Abort, not the base Close.
    If Not CloseOnMono(Me, AddressOf MyBase.Abort) Then MyBase.Close()
  End Sub

  Public Function DeleteStation(LineNumber As String) As Boolean Implements ICoreUIService.DeleteStation
    ' A False here comes from the service, while a communication failure throws instead of
    ' returning False, so callers must handle both.
    Return Channel.DeleteStation(LineNumber)
  End Function
  Public Function GetAllStations() As List(Of StationInfo) Implements ICoreUIService.GetAllStations
    Return Channel.GetAllStations
  End Function
  Public Function GetServiceStatuses() As List(Of ServiceStatus) Implements ICoreUIService.GetServiceStatuses
    Return Channel.GetServiceStatuses
  End Function
  Public Function GetStationList() As List(Of StationMaster) Implements ICoreUIService.GetStationList
    Return Channel.GetStationList
  End Function

  Public Function GetVersion() As String Implements ICoreUIService.GetVersion
    Return Channel.GetVersion
  End Function

  Public Function InsertStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.InsertStation
    Return Channel.InsertStation(StnMaster)
  End Function


  Public Function UpdateStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
    Return Channel.UpdateStation(StnMaster)
  End Function

  Public Function UpdateStationList() As Boolean Implements ICoreUIService.UpdateStationList
    Return Channel.UpdateStationList
  End Function
  ''' <summary>
  ''' Each TableMaster operation follows the same pass-through rule: no checks or retries happen on
  ''' this side, and any fault surfaces to the caller.
  ''' </summary>
  Public Function TableMaster_Insert(pTableMaster As TableMaster) As Boolean Implements ICoreUIService.TableMaster_Insert
    Return Channel.TableMaster_Insert(pTableMaster)
  End Function

  Public Function TableMaster_Update(pTableMaster As TableMaster) As Boolean Implements ICoreUIService.TableMaster_Update
    Return Channel.TableMaster_Update(pTableMaster)
  End Function

  ''' <summary>
  ''' A lookup by a single RecordId still returns a list, handed back exactly as the service sent
  ''' it.
  ''' </summary>
  Public Function TableMaster_GetByRecordId(RecordId As Integer) As List(Of TableMaster) Implements ICoreUIService.TableMaster_GetByRecordId
    Return Channel.TableMaster_GetByRecordId(RecordId)
  End Function

  Public Function TableMaster_GetByTableName(TableName As String) As List(Of TableMaster) Implements ICoreUIService.TableMaster_GetByTableName
    Return Channel.TableMaster_GetByTableName(TableName)
  End Function
  Public Function TableMaster_GetAll() As List(Of TableMaster) Implements ICoreUIService.TableMaster_GetAll
    Return Channel.TableMaster_GetAll
  End Function
End Class
