Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>The program's strings, from Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("GalriTec.Velvalin.UnitMaster.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property AppControls_UpdatePrinterInfo_ST_Text_Idle() As String
            Get
                Return ResourceManager.GetString("AppControls_UpdatePrinterInfo_ST_Text_Idle", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls_UpdatePrinterInfo_ST_Text_Initializing() As String
            Get
                Return ResourceManager.GetString("AppControls_UpdatePrinterInfo_ST_Text_Initializing", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls__UpdatePrinterInfo_Text__2() As String
            Get
                Return ResourceManager.GetString("AppControls__UpdatePrinterInfo_Text__2", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls__UpdatePrinterInfo_Text__3() As String
            Get
                Return ResourceManager.GetString("AppControls__UpdatePrinterInfo_Text__3", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls__UpdatePrinterInfo_Text__4() As String
            Get
                Return ResourceManager.GetString("AppControls__UpdatePrinterInfo_Text__4", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls__UpdatePrinterInfo_Text__5() As String
            Get
                Return ResourceManager.GetString("AppControls__UpdatePrinterInfo_Text__5", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls__UpdatePrinterInfo_Text__6() As String
            Get
                Return ResourceManager.GetString("AppControls__UpdatePrinterInfo_Text__6", Culture)
            End Get
        End Property

        Friend ReadOnly Property AppControls__UpdatePrinterInfo_Text__7() As String
            Get
                Return ResourceManager.GetString("AppControls__UpdatePrinterInfo_Text__7", Culture)
            End Get
        End Property

        Friend ReadOnly Property Connection_OK() As String
            Get
                Return ResourceManager.GetString("Connection_OK", Culture)
            End Get
        End Property

        Friend ReadOnly Property Exclamation() As String
            Get
                Return ResourceManager.GetString("Exclamation", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_DoStateExitTasks_LogMsg__2() As String
            Get
                Return ResourceManager.GetString("Main_DoStateExitTasks_LogMsg__2", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_DoStateExitTasks_LogMsg__3() As String
            Get
                Return ResourceManager.GetString("Main_DoStateExitTasks_LogMsg__3", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_DoStateExitTasks_LogMsg__4() As String
            Get
                Return ResourceManager.GetString("Main_DoStateExitTasks_LogMsg__4", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_FinalizePrinter_LogMsg__1() As String
            Get
                Return ResourceManager.GetString("Main_FinalizePrinter_LogMsg__1", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_InitializePrinter_LogMsg__1() As String
            Get
                Return ResourceManager.GetString("Main_InitializePrinter_LogMsg__1", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_PrinterControl_StatusChange_LogMsg__1() As String
            Get
                Return ResourceManager.GetString("Main_PrinterControl_StatusChange_LogMsg__1", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_ProcessTicket_BigMessageBox_Text__2() As String
            Get
                Return ResourceManager.GetString("Main_ProcessTicket_BigMessageBox_Text__2", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_ProcessTicket_BigMessageBox_Text__3() As String
            Get
                Return ResourceManager.GetString("Main_ProcessTicket_BigMessageBox_Text__3", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_ProcessTicket_LogMsg__3() As String
            Get
                Return ResourceManager.GetString("Main_ProcessTicket_LogMsg__3", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_LogMsg__10() As String
            Get
                Return ResourceManager.GetString("Main_SM_LogMsg__10", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_LogMsg__11() As String
            Get
                Return ResourceManager.GetString("Main_SM_LogMsg__11", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_LogMsg__9() As String
            Get
                Return ResourceManager.GetString("Main_SM_LogMsg__9", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_Processing_Log_Msg__2() As String
            Get
                Return ResourceManager.GetString("Main_SM_Processing_Log_Msg__2", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_btnUseRemaining_Text__7() As String
            Get
                Return ResourceManager.GetString("Main_SM_btnUseRemaining_Text__7", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_lblUMUsed_Text__6() As String
            Get
                Return ResourceManager.GetString("Main_SM_lblUMUsed_Text__6", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_SM_lblUMUsed_Text__9() As String
            Get
                Return ResourceManager.GetString("Main_SM_lblUMUsed_Text__9", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UpdatePrinterInfo__2() As String
            Get
                Return ResourceManager.GetString("Main_UpdatePrinterInfo__2", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UpdatePrinterStatus_LogMsg_Text__11() As String
            Get
                Return ResourceManager.GetString("Main_UpdatePrinterStatus_LogMsg_Text__11", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UpdatePrinterStatus_LogMsg__2() As String
            Get
                Return ResourceManager.GetString("Main_UpdatePrinterStatus_LogMsg__2", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UpdatePrinterStatus_LogMsg__20() As String
            Get
                Return ResourceManager.GetString("Main_UpdatePrinterStatus_LogMsg__20", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main_UpdatePrinterStatus_LogMsg__6() As String
            Get
                Return ResourceManager.GetString("Main_UpdatePrinterStatus_LogMsg__6", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main__FrmMain_SM_btnStartProductionRun_ContinueUnits() As String
            Get
                Return ResourceManager.GetString("Main__FrmMain_SM_btnStartProductionRun_ContinueUnits", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main__FrmMain_SM_lblInboundUnits_0() As String
            Get
                Return ResourceManager.GetString("Main__FrmMain_SM_lblInboundUnits_0", Culture)
            End Get
        End Property

        Friend ReadOnly Property Main__FrmMain_SM_lblOutboundUnits_0() As String
            Get
                Return ResourceManager.GetString("Main__FrmMain_SM_lblOutboundUnits_0", Culture)
            End Get
        End Property

        Friend ReadOnly Property Not_Connected() As String
            Get
                Return ResourceManager.GetString("Not_Connected", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_BF_Text() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_BF_Text", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Grade() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Grade", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Machine_Center() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Machine_Center", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Machine_ID() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Machine_ID", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Material_Input() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Material_Input", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Material_Output() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Material_Output", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Output_Product() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Output_Product", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_RunClose_TimeDate() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_RunClose_TimeDate", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_RunOpen_TimeDate() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_RunOpen_TimeDate", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Run_Number() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Run_Number", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Species() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Species", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Thickness() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Thickness", Culture)
            End Get
        End Property

        Friend ReadOnly Property Summary__FrmMain_SM_dgvSummary_Yield() As String
            Get
                Return ResourceManager.GetString("Summary__FrmMain_SM_dgvSummary_Yield", Culture)
            End Get
        End Property

    End Module

End Namespace
