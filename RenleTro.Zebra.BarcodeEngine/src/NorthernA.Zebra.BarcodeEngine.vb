' Builds XML argument strings for scanner commands. Each class holds the values for one command,
' and most turn them into an inArgs document through a GetXml method. The GetXml methods format
' strings by hand, so the XmlSerialization attributes affect output only when an XmlSerializer
' processes these objects. Enum values are written as their integers. Each class offers a public
' parameterless constructor alongside those taking values, which XmlSerializer requires.
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Xml.XPath
Imports System.Drawing


#Region "Serializer Classes"
<XmlRoot("inArgs")>
Public Class CMDGetDeviceTopology
    Public Function GetXml() As String
        ' Returns a fixed, empty argument document, since this class carries no values to insert.
        Return "<inArgs></inArgs>"
    End Function
End Class

<XmlRoot("inArgs")>
Public Class CMDRegisterForEvents
    <XmlArrayItem("arg-int")>
    <XmlArray("cmdArgs")>
    Public cmdArgs As List(Of String)
End Class

<XmlRoot("inArgs")>
Public Class CMDScannerID
    <XmlElement("scannerID")>
    Public scannerID As Integer

    ''' <summary>
    ''' Leaves scannerID at 0. Callers that send a command should use the other constructor or set
    ''' the field afterwards.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal ScannerID As Integer)
        Me.scannerID = ScannerID
    End Sub
End Class


''' <summary>
''' Has no XmlRoot attribute, so an XmlSerializer would name the root after the class. GetXml writes
''' the inArgs root itself.
''' </summary>
Public Class CMDSetAction
    Public scannerID As Integer
    <XmlElement("arg-int")>
    Public Action As ActionCommand

    Public Sub New()

    End Sub

    Public Sub New(ByVal ScannerId As Integer, ByVal Action As ActionCommand)
        Me.scannerID = ScannerId
        Me.Action = Action
    End Sub

    ''' <summary>
    ''' This builds the string by hand, so the serializer attributes play no part here. The
    ''' action goes out as its integer in the argument list; scanner 1 with an action valued 5 gives
    ''' &lt;scannerID&gt;1&lt;/scannerID&gt;&lt;cmdArgs&gt;&lt;arg-int&gt;5&lt;/arg-int&gt;&lt;/cmdArgs&gt;.
    ''' </summary>
    Public Function GetXml() As String
        Return String.Format("<inArgs><scannerID>{0}</scannerID><cmdArgs><arg-int>{1}</arg-int></cmdArgs></inArgs>", Me.scannerID, CInt(Action))
    End Function


End Class

Public Class CMDGetPairingBarcode

    ''' <summary>
    ''' Fixed at 3 and always written as the first arg-int, ahead of the nested arg-xml block.
    ''' </summary>
    Private Const _type As Integer = 3
    Public prot As Protocol
    Public dOption As DefaultOption
    Public size As ImageSize

    Public Sub New()

    End Sub
    Public Sub New(ByVal prot As Protocol, ByVal dOption As DefaultOption, ByVal size As ImageSize)
        Me.prot = prot
        Me.dOption = dOption
        Me.size = size
    End Sub
    Public Function GetXml() As String
        ' Nests a second inArgs inside arg-xml and omits scannerID. For example, SSI_BT_LE,
        ' SetFactoryDefaults and Medium give arg-int 3, then prot 23, dOption 1 and size 2.
        Return String.Format("<inArgs><cmdArgs><arg-int>{0}</arg-int><arg-xml><inArgs><prot>{1}</prot><dOption>{2}</dOption><size>{3}</size></inArgs></arg-xml></cmdArgs></inArgs>", _type, CInt(prot), CInt(dOption), CInt(size))
    End Function

    Public Enum DefaultOption

        NotApplicaple = 0
        SetFactoryDefaults = 1
        RestoreFactoryDefaults = 2

    End Enum

    Public Enum ImageSize
        Small = 1
        Medium = 2
        Large = 3
    End Enum


    ''' <summary>
    ''' Members are not listed in numeric order. GetXml writes CInt of the chosen member, so only
    ''' the assigned numbers matter.
    ''' </summary>
    Public Enum Protocol
        Legacy = 1
        SerialPortProfile_SPP = 14
        HumanInterfaceDevice_HID = 17
        SSIBTClassic_NonDiscoverable = 22
        SSI_BT_LE = 23
        SSI_BT_wMFi_iOS_Support = 19
    End Enum
End Class


Public Class CMDDeviceSwitchHostMode
    Public Const USB_IBMHID As String = "XUA-45001-1"
    Public Const USB_IBMTT As String = "XUA-45001-2"
    Public Const USB_HIDKB As String = "XUA-45001-3"
    Public Const USB_OPOS As String = "XUA-45001-8"
    Public Const USB_SNAPIwImaging As String = "XUA-45001-9"
    Public Const USB_SNAPINoImaging As String = "XUA-45001-10"
    Public Const USB_CDCSerialEmulation As String = "XUA-45001-11"

    Public scannerID As Integer
    <XmlElement("arg-string")>
    Public HostMode As String
    <XmlElement("arg-bool")>
    Public SilentSwitch As Boolean
    <XmlElement("arg-bool")>
    Public PermChange As Boolean

    Public Sub New()

    End Sub
    Public Sub New(ByVal ScannerId As Integer, ByVal newHostMode As USBHostMode, ByVal Silent As Boolean, ByVal Permanent As Boolean)
        Me.scannerID = ScannerId
        ' Stores the code already wrapped in arg-string tags, and GetXml inserts it unchanged.
        Me.HostMode = ModeString(newHostMode)
        Me.SilentSwitch = Silent
        Me.PermChange = Permanent
    End Sub

    ''' <summary>
    ''' Maps each recognised mode to its constant code, wrapped in arg-string tags.
    ''' </summary>
    Private Function ModeString(ByVal m As USBHostMode) As String
        Select Case m
            Case USBHostMode.USB_IBMHID
                Return "<arg-string>" & USB_IBMHID & "</arg-string>"

            Case USBHostMode.USB_IBMTT
                Return "<arg-string>" & USB_IBMTT & "</arg-string>"

            Case USBHostMode.USB_HIDKB
                Return "<arg-string>" & USB_HIDKB & "</arg-string>"

            Case USBHostMode.USB_OPOS
                Return "<arg-string>" & USB_OPOS & "</arg-string>"

            Case USBHostMode.USB_SNAPIwImaging
                Return "<arg-string>" & USB_SNAPIwImaging & "</arg-string>"

            Case USBHostMode.USB_SNAPINoImaging
                Return "<arg-string>" & USB_SNAPINoImaging & "</arg-string>"

            Case USBHostMode.USB_CDCSerialEmulation
                Return "<arg-string>" & USB_CDCSerialEmulation & "</arg-string>"

            ' Any value matching no case, such as an integer cast to USBHostMode, falls back to
            ' XUA-45001-10.
            Case Else
                Return "<arg-string>" & USB_SNAPINoImaging & "</arg-string>"

        End Select
    End Function

    ''' <summary>
    ''' Booleans format as True or False. HostMode is inserted already wrapped in arg-string
    ''' tags, as the first of the three arguments.
    ''' </summary>
    Public Function GetXml() As String
        ' For example, scanner 2 with USB_HIDKB, Silent True and Permanent False gives scannerID
        ' 2. Its cmdArgs then hold arg-string XUA-45001-3, arg-bool True and arg-bool False, in
        ' that order.
        Return String.Format("<inArgs><scannerID>{0}</scannerID><cmdArgs>{1}<arg-bool>{2}</arg-bool><arg-bool>{3}</arg-bool></cmdArgs></inArgs>", Me.scannerID, Me.HostMode, Me.SilentSwitch, Me.PermChange)
    End Function
End Class

#End Region
