Imports System.Xml.Serialization

''' <summary>
''' Application-wide settings and units of measure.
''' </summary>
Public Module App

    Public Const ApplicationName As String = "UnitMaster"
    Public Const UM_LinearFeet As String = "LF"
    Public Const UM_Pieces As String = "PCs"
    Public Const UM_BoardFeet As String = "BF"

    Private _configuration As AppConfiguration

    ''' <summary>
    ''' Loaded from the user's application data folder on first use; the shipped defaults when
    ''' no file has been written yet.
    ''' </summary>
    Public Property Configuration As AppConfiguration
        Get
            If _configuration Is Nothing Then _configuration = AppConfiguration.Load()
            Return _configuration
        End Get
        Set(value As AppConfiguration)
            _configuration = value
        End Set
    End Property

End Module

''' <summary>
''' The station's settings, saved as XML by Write.
''' </summary>
Public Class AppConfiguration

    Public Property CoreEndPointName As String = "NetTcpBinding_ICoreService"
    Public Property Printer_IP_Address As String = "127.0.0.1"
    ''' <summary>
    ''' In printer dots (203 dpi): 1218 is 6 inches.
    ''' </summary>
    Public Property LabelLength As Integer = 1218
    Public Property MachineID As String = "UM01"
    Public Property StationName As String = "UnitMaster 1"
    Public Property MachineCenter As String = "Rough Mill"
    Public Property AllowedMachineCenters As String = "Rough Mill,Cut-Off Saw,High Speed,Partner,Eventory,Board Line,Board Line Logon"
    Public Property VerboseLoggingEnabled As Boolean = False
    Public Property BarcodeRepeaterEnabled As Boolean = False
    Public Property BarcodeRepeaterComPort As String = "/dev/ttyS0"
    ''' <summary>
    ''' SHA-256 of the options password; the shipped password is "velvalin".
    ''' </summary>
    Public Property InstalledResourceCode As String = RenleTro.Utility.Security.EncryptStringSHA256("velvalin")
    Public Property Bounds As Rectangle
    Public Property WindowState As FormWindowState = FormWindowState.Normal
    Public Property Previous_Time_Interval As Date

    <XmlIgnore>
    Public Shared ReadOnly Property FileName As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GalriTec", ApplicationName, "UnitMaster.config.xml")
        End Get
    End Property

    Public Shared Function Load() As AppConfiguration
        If IO.File.Exists(FileName) Then
            Using r As New IO.StreamReader(FileName)
                Return CType(New XmlSerializer(GetType(AppConfiguration)).Deserialize(r), AppConfiguration)
            End Using
        End If
        Return New AppConfiguration()
    End Function

    Public Sub Write()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FileName))
        Using w As New IO.StreamWriter(FileName)
            Call New XmlSerializer(GetType(AppConfiguration)).Serialize(w, Me)
        End Using
    End Sub

End Class
