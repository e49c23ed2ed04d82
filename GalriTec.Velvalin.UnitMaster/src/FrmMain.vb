' Partial Windows Forms main window that holds the production-run state, label data and device
' connections, and builds two Zebra (ZPL) label templates in its constructor. The constructor runs
' the designer setup and then fills the read-only templates. It then opens the event log and the
' print queue, wires the inbound and outbound tile clicks to separate handlers, and starts a timer
' that checks device status every five seconds. Dispose releases the component container, which
' also holds that timer, before disposing the base form.
Imports RenleTro.Velvalin.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only when disposing is True, so a finalizer-driven call does
            ' not touch other managed objects.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' In Finally so the base form is disposed even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' InitializeComponent runs first so the designer-built controls, such as the tiles wired
    ''' below, exist before handlers are attached.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Read-only template set here because that is only possible in the constructor. {0} is
        ' printed twice, as heading text and as a Code 128 barcode with its human-readable line.
        ' Placeholders {1} to {12} are item, size, LF, BF, PC, lengths, vendor, work center,
        ' counted by, date, type and ply.
        TEMPLATE_VelvalinLabel = "^XA^CI0^FO40,30^A0N,50,50^FDTicket {0}^FS^FO40,90^BCN,100,Y,N,N^FD{0}^FS^FO40,250^A0N,36,36^FDItem: {1}^FS" &
            "^FO40,295^A0N,36,36^FDSize: {2}^FS^FO40,340^A0N,36,36^FDLF: {3}  BF: {4}  PC: {5}^FS^FO40,385^A0N,36,36^FDLengths: {6}^FS" &
            "^FO40,430^A0N,36,36^FDVendor: {7}^FS^FO40,475^A0N,36,36^FDWork Center: {8}^FS^FO40,520^A0N,36,36^FDCounted By: {9}  Date: {10}^FS" &
            "^FO40,565^A0N,36,36^FDType: {11}  Ply: {12}^FS^XZ"
        ' Omits vendor, counted-by and date, so the indices shift: {7} is work center and {8}, {9}
        ' are type and ply. Arguments ordered for the first template would land in the wrong
        ' fields here.
        TEMPLATE_VelvalinFGLabel = "^XA^CI0^FO40,30^A0N,50,50^FDFG Ticket {0}^FS^FO40,90^BCN,100,Y,N,N^FD{0}^FS^FO40,250^A0N,36,36^FDItem: {1}^FS" &
            "^FO40,295^A0N,36,36^FDSize: {2}^FS^FO40,340^A0N,36,36^FDLF: {3}  BF: {4}  PC: {5}^FS^FO40,385^A0N,36,36^FDLengths: {6}^FS" &
            "^FO40,430^A0N,36,36^FDWork Center: {7}^FS^FO40,475^A0N,36,36^FDType: {8}  Ply: {9}^FS^XZ"
        elog = New EventLog(EVENTLOGGER_LOGNAME) With {.Source = EVENTLOGGER_SOURCE}
        PrintQueue = New List(Of VelvalinLabel)
        AddHandler tcInbound.ItemClick, AddressOf HandleTileItemClick
        ' Inbound and outbound tiles use different click handlers.
        AddHandler tcOutbound.ItemClick, AddressOf TileItem_ItemClick
        ' Passing the container lets the form's Dispose dispose this timer. Tick fires every 5000
        ' ms on the UI thread.
        Dim deviceStatusTimer As New Timer(_components) With {.Interval = 5000}
        AddHandler deviceStatusTimer.Tick, AddressOf CheckDeviceStatus
        deviceStatusTimer.Start()
    End Sub

    Private _printerControl As PrinterControl

    Public mMachineCenter As MachineCenter
    Private _machineCenters As List(Of MachineCenter)
    ''' <summary>
    ''' The current production run (if started)
    ''' </summary>
    Private _productionRun As ProductionRunMaster

    Private _unitMasters As List(Of RenleTro.Velvalin.Core.UnitMaster)

    Private _printerSerialNumber As String
    Private _printerMac As String
    Private _currentState As SysState
    Private _previousState As SysState
    Private _lastUpdate As Date
    Private _lastInput As String

    ''' <summary>
    ''' The total amount of all input UnitMasters for a current LOS/BOS
    ''' </summary>
    Public TotalInput As Double

    ''' <summary>
    ''' The total amount of all Outputs processed
    ''' </summary>
    Public TotalOutput As Double


    Public CurrentLabelNum As Integer

    Public MaterialAmtLeft As Integer
    Private _isAutoClicking As Boolean

    Private ScannedLabels As List(Of String)

    Public mThickness As String
    Public mGrade As String
    Public mItemCode As String
    Public mSpecies As String
    Public mAvgLength As String
    Public mPieces As String
    Public mLF As String
    Public mBF As String
    Public mPly As String
    Public mNumOfFill As String
    Public mCap As String
    Public mFill As String
    Public mWidth As String
    Public mWorkCenter As String
    Public mVendor As String
    Public mCountedBy As String
    Public mLengths As String
    Public mInput As String
    Public InboundCount As Integer
    Public OutboundCount As Integer
    Public PrintQueue As List(Of VelvalinLabel)

    Private _coreClient As CoreClientControl

    ''' <summary>
    ''' Are we connected to The Core now?
    ''' </summary>
    Public mCoreConnected As Boolean
    Private _coreAuthenticated As Boolean
    Public Const EVENTLOGGER_SOURCE As String = "GalriTec.Velvalin.UnitMaster"
    Public Const EVENTLOGGER_LOGNAME As String = "GalriTec"
    Public elog As EventLog


    ''' <summary>
    ''' Both templates contain composite-format placeholders and are not printable until formatted.
    ''' </summary>
    Public ReadOnly TEMPLATE_VelvalinLabel As String    'Specific Velvalin Label
    Public ReadOnly TEMPLATE_VelvalinFGLabel As String

    Private _barcodeEngine As RenleTro.Zebra.BarcodeEngine.BarcodeEngine
    Private _activeScanner As RenleTro.Zebra.BarcodeEngine.scanner
    Private _repeaterConnection As RenleTro.Communications.SerialConnection
End Class
