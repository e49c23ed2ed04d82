' Defines the duplex WCF contract that stations call to authenticate and to read and write ticket
' logs, unit, production run, machine center, item code and table master records, along with the
' ErrorCode values. A station calls AuthenticateStation with its activation key and then passes an
' AuthToken string to StationLogOff, SetStationStatus and every data operation; Subscribe,
' Unsubscribe and GetVersion take no token. Because the contract names a callback contract, the
' server can push calls on ICoreServiceEvents back over the same session.
Imports System.ServiceModel
Imports System.Xml.Serialization

<Serializable>
<XmlType("ErrorCode")>
Public Enum ErrorCode
    Success = 0
    NotAuthorized = 1
    InvalidActivationKey = 2
    NoRowsFound = 3
    InvalidStationNumber = 4
    DatabaseError = 5
    NotFound = 6
    ItemDoesNotExist = 7
    RecordExists = 8
    ServerFault = 9
    NoResponse = 10
    BaseNotAuthorized = 11
    DBNoRecord = 12
    CredentialsRequired = 13
    ''' <summary>
    ''' The first transfer error code: IsTxError counts this code and every one above it.
    ''' </summary>
    ErrMsg = 14
    ''' <summary>
    ''' Unknown sits apart at 255, leaving 15 through 254 unused, and by the ErrMsg rule it falls in
    ''' the transfer range too.
    ''' </summary>
    Unknown = 255
End Enum

''' <summary>
''' CallbackContract makes this a duplex contract, so a client needs a duplex-capable binding and an
''' ICoreServiceEvents implementation to connect.
''' </summary>
<ServiceContract(CallbackContract:=GetType(ICoreServiceEvents))>
Public Interface ICoreService
    <OperationContract> Sub Subscribe()
    <OperationContract> Sub Unsubscribe()
    <OperationContract> Function GetVersion() As String
    <OperationContract> Function AuthenticateStation(ByVal ActivationKey As String) As CoreAuthResponse
    <OperationContract> Sub StationLogOff(ByVal AuthToken As String)
    <OperationContract> Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse
    <OperationContract> Function TicketLog_Insert(ByVal AuthToken As String, ByVal pTicketLog As VelvalinLabel) As CoreResponse
    <OperationContract> Function TicketLog_GetByLabelNum(ByVal AuthToken As String, ByVal LabelNum As String) As CoreTicketLogResponse
    ''' <summary>
    ''' Direction is a free-form string, and this contract does not fix which values it accepts.
    ''' </summary>
    <OperationContract> Function TicketLog_GetHighestLabelNum(ByVal AuthToken As String, ByVal Direction As String) As CoreTicketLogResponse
    <OperationContract> Function UnitMaster_Insert(ByVal AuthToken As String, ByVal pUnitMaster As UnitMaster) As CoreResponse
    <OperationContract> Function UnitMaster_Update(ByVal AuthToken As String, ByVal pUnitMaster As UnitMaster) As CoreResponse
    <OperationContract> Function UnitMaster_GetByInboundUnit(ByVal AuthToken As String, ByVal InboundUnit As Long) As CoreUnitMasterResponse
    <OperationContract> Function UnitMaster_GetByInboundAndOutboundUnit(ByVal AuthToken As String, ByVal InboundUnit As Long, ByVal OutboundUnit As Long) As CoreUnitMasterResponse
    <OperationContract> Function UnitMaster_GetByDateRange(ByVal AuthToken As String, ByVal StartDate As Date, ByVal EndDate As Date) As CoreUnitMasterResponse
    <OperationContract> Function FGItemCode_GetAll(ByVal AuthToken As String) As CoreFGItemCodeLogResponse
    <OperationContract> Function ProductionRunMaster_Insert(ByVal AuthToken As String, ByVal pProductionRunMaster As ProductionRunMaster) As CoreResponse
    <OperationContract> Function ProductionRunMaster_Update(ByVal AuthToken As String, ByVal pProductionRunMaster As ProductionRunMaster) As CoreResponse
    <OperationContract> Function ProductionRunMaster_GetByMachineCenterAndMachineID(ByVal AuthToken As String, ByVal MachineCenter As String, ByVal MachineID As String) As CoreProductionRunMasterResponse
    <OperationContract> Function MachineCenterInfo_GetByMachineCenter(ByVal AuthToken As String, ByVal MachineCenter As String) As CoreMachineCenterResponse
    <OperationContract> Function MachineCenterInfo_GetAll(ByVal AuthToken As String) As CoreMachineCenterResponse
    <OperationContract> Function TableMaster_Insert(ByVal AuthToken As String, ByVal pTableMaster As TableMaster) As CoreResponse
    <OperationContract> Function TableMaster_Update(ByVal AuthToken As String, ByVal pTableMaster As TableMaster) As CoreResponse
    <OperationContract> Function TableMaster_GetByRecordId(ByVal AuthToken As String, ByVal RecordId As Integer) As CoreTableMasterResponse
    <OperationContract> Function TableMaster_GetByTableName(ByVal AuthToken As String, ByVal TableName As String) As CoreTableMasterResponse
    <OperationContract> Function TableMaster_GetAll(ByVal AuthToken As String) As CoreTableMasterResponse
End Interface

Public Interface ICoreServiceEvents
    ''' <summary>
    ''' This callback is one-way, so the server does not wait for a reply when it invokes it.
    ''' </summary>
    <OperationContract(IsOneWay:=True)> Sub placeholder()
End Interface
