' Wraps a WCF duplex proxy so callers can invoke each ICoreService operation through one object
' while the service can also call back into the client. Every contract method passes its arguments
' unchanged to the base class's Channel and returns the service's reply, so faults and timeouts
' surface as exceptions from the WCF channel. The client keeps no state of its own beyond what
' DuplexClientBase holds, and callers supply AuthToken values on each call. Abort and Close are
' shadowed to go through shared helpers, and CoreCallbackHandler gives an empty implementation of
' ICoreServiceEvents.
Imports System.ServiceModel

#Region " Client and Callback Handler "

Public Class CoreClient
    Inherits DuplexClientBase(Of ICoreService)
    Implements ICoreService

    ''' <summary>
    ''' Every constructor needs an InstanceContext wrapping the object that will receive callbacks,
    ''' because DuplexClientBase needs a target for calls coming from the service.
    ''' </summary>
    Public Sub New(callbackInstance As System.ServiceModel.InstanceContext)
        MyBase.New(callbackInstance)
    End Sub

    ''' <summary>
    ''' Binding and address come from the named endpoint in the application configuration. The
    ''' overloads that also take remoteAddress keep that binding but use the given address instead.
    ''' </summary>
    Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, endpointConfigurationName As String)
        MyBase.New(callbackInstance, endpointConfigurationName)
    End Sub

    Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, endpointConfigurationName As String, remoteAddress As String)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, endpointConfigurationName As String, remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Builds the endpoint entirely in code from the given binding and address, with no
    ''' configuration lookup.
    ''' </summary>
    Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, binding As System.ServiceModel.Channels.Binding, remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub

    Public Sub Subscribe() Implements ICoreService.Subscribe
        ' If the client was not opened explicitly, WCF opens the channel on first use, so the
        ' first call through Channel may also carry the connection cost.
        MyBase.Channel.Subscribe()
    End Sub

    Public Sub Unsubscribe() Implements ICoreService.Unsubscribe
        MyBase.Channel.Unsubscribe()
    End Sub

    ''' <summary>
    ''' See DuplexChannel: under Mono an abort never throws and Close does not wait a minute.
    ''' </summary>
    Public Shadows Sub Abort()
        ' Shadows, not Overrides, means only calls made through a CoreClient reference reach this
        ' method. Code holding the object as ClientBase or ICommunicationObject still runs the
        ' base Abort. The delegate points at MyBase.Abort, so the helper calls the base method and
        ' not this one again.
        AbortQuietly(AddressOf MyBase.Abort)
    End Sub

    Public Shadows Sub Close()
        ' CloseOnMono gets the client and the base abort. When it returns False, the ordinary WCF
        ' Close runs, which waits for pending work and throws if the channel has already faulted.
        If Not CloseOnMono(Me, AddressOf MyBase.Abort) Then MyBase.Close()
    End Sub

    Public Function GetVersion() As String Implements ICoreService.GetVersion
        Return MyBase.Channel.GetVersion()
    End Function

    ''' <summary>
    ''' AuthenticateStation takes no token. The other data operations take an AuthToken string,
    ''' which this class forwards without checking or storing it.
    ''' </summary>
    Public Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse Implements ICoreService.AuthenticateStation
        Return MyBase.Channel.AuthenticateStation(ActivationKey)
    End Function

    Public Sub StationLogOff(AuthToken As String) Implements ICoreService.StationLogOff
        MyBase.Channel.StationLogOff(AuthToken)
    End Sub

    Public Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
        Return MyBase.Channel.SetStationStatus(AuthToken, Status)
    End Function

    Public Function TicketLog_Insert(AuthToken As String, pTicketLog As VelvalinLabel) As CoreResponse Implements ICoreService.TicketLog_Insert
        Return MyBase.Channel.TicketLog_Insert(AuthToken, pTicketLog)
    End Function

    Public Function TicketLog_GetHighestLabelNum(AuthToken As String, Direction As String) As CoreTicketLogResponse Implements ICoreService.TicketLog_GetHighestLabelNum
        Return MyBase.Channel.TicketLog_GetHighestLabelNum(AuthToken, Direction)
    End Function

    Public Function TicketLog_GetByLabelNum(AuthToken As String, LabelNum As String) As CoreTicketLogResponse Implements ICoreService.TicketLog_GetByLabelNum
        Return MyBase.Channel.TicketLog_GetByLabelNum(AuthToken, LabelNum)
    End Function

    Public Function UnitMaster_Insert(AuthToken As String, pUnitMaster As UnitMaster) As CoreResponse Implements ICoreService.UnitMaster_Insert
        Return MyBase.Channel.UnitMaster_Insert(AuthToken, pUnitMaster)
    End Function

    Public Function UnitMaster_Update(AuthToken As String, pUnitMaster As UnitMaster) As CoreResponse Implements ICoreService.UnitMaster_Update
        Return MyBase.Channel.UnitMaster_Update(AuthToken, pUnitMaster)
    End Function

    Public Function UnitMaster_GetByInboundUnit(AuthToken As String, InboundUnit As Long) As CoreUnitMasterResponse Implements ICoreService.UnitMaster_GetByInboundUnit
        Return MyBase.Channel.UnitMaster_GetByInboundUnit(AuthToken, InboundUnit)
    End Function

    ''' <summary>
    ''' The inbound unit goes first and the outbound unit second, as in the contract. Callers must
    ''' keep that order because both are Long and a swap still compiles.
    ''' </summary>
    Public Function UnitMaster_GetByInboundAndOutboundUnit(AuthToken As String, InboundUnit As Long, OutboundUnit As Long) As CoreUnitMasterResponse Implements ICoreService.UnitMaster_GetByInboundAndOutboundUnit
        Return MyBase.Channel.UnitMaster_GetByInboundAndOutboundUnit(AuthToken, InboundUnit, OutboundUnit)
    End Function

    ''' <summary>
    ''' The client does not check that StartDate comes before EndDate. Both values reach the service
    ''' exactly as given.
    ''' </summary>
    Public Function UnitMaster_GetByDateRange(AuthToken As String, StartDate As DateTime, EndDate As DateTime) As CoreUnitMasterResponse Implements ICoreService.UnitMaster_GetByDateRange
        Return MyBase.Channel.UnitMaster_GetByDateRange(AuthToken, StartDate, EndDate)
    End Function

    Public Function FGItemCode_GetAll(AuthToken As String) As CoreFGItemCodeLogResponse Implements ICoreService.FGItemCode_GetAll
        Return MyBase.Channel.FGItemCode_GetAll(AuthToken)
    End Function

    Public Function ProductionRunMaster_Insert(AuthToken As String, pProductionRunMaster As ProductionRunMaster) As CoreResponse Implements ICoreService.ProductionRunMaster_Insert
        Return MyBase.Channel.ProductionRunMaster_Insert(AuthToken, pProductionRunMaster)
    End Function

    Public Function ProductionRunMaster_Update(AuthToken As String, pProductionRunMaster As ProductionRunMaster) As CoreResponse Implements ICoreService.ProductionRunMaster_Update
        Return MyBase.Channel.ProductionRunMaster_Update(AuthToken, pProductionRunMaster)
    End Function

    Public Function ProductionRunMaster_GetByMachineCenterAndMachineID(AuthToken As String, MachineCenter As String, MachineID As String) As CoreProductionRunMasterResponse Implements ICoreService.ProductionRunMaster_GetByMachineCenterAndMachineID
        Return MyBase.Channel.ProductionRunMaster_GetByMachineCenterAndMachineID(AuthToken, MachineCenter, MachineID)
    End Function

    Public Function MachineCenterInfo_GetByMachineCenter(AuthToken As String, MachineCenter As String) As CoreMachineCenterResponse Implements ICoreService.MachineCenterInfo_GetByMachineCenter
        Return MyBase.Channel.MachineCenterInfo_GetByMachineCenter(AuthToken, MachineCenter)
    End Function

    Public Function MachineCenterInfo_GetAll(AuthToken As String) As CoreMachineCenterResponse Implements ICoreService.MachineCenterInfo_GetAll
        Return MyBase.Channel.MachineCenterInfo_GetAll(AuthToken)
    End Function

    Public Function TableMaster_Insert(AuthToken As String, pTableMaster As TableMaster) As CoreResponse Implements ICoreService.TableMaster_Insert
        Return MyBase.Channel.TableMaster_Insert(AuthToken, pTableMaster)
    End Function

    Public Function TableMaster_Update(AuthToken As String, pTableMaster As TableMaster) As CoreResponse Implements ICoreService.TableMaster_Update
        Return MyBase.Channel.TableMaster_Update(AuthToken, pTableMaster)
    End Function

    Public Function TableMaster_GetByRecordId(AuthToken As String, RecordId As Integer) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetByRecordId
        Return MyBase.Channel.TableMaster_GetByRecordId(AuthToken, RecordId)
    End Function

    Public Function TableMaster_GetByTableName(AuthToken As String, TableName As String) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetByTableName
        Return MyBase.Channel.TableMaster_GetByTableName(AuthToken, TableName)
    End Function

    Public Function TableMaster_GetAll(AuthToken As String) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetAll
        Return MyBase.Channel.TableMaster_GetAll(AuthToken)
    End Function

End Class

Public Class CoreCallbackHandler
    Implements ICoreServiceEvents


    ''' <summary>
    ''' This is the only ICoreServiceEvents member, and its body is empty, so a call to it from the
    ''' service does nothing on the client.
    ''' </summary>
    Public Sub placeholder() Implements ICoreServiceEvents.placeholder
    End Sub

End Class

#End Region
