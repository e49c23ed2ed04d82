''' <summary>
''' The list of supports commands supported in the ExecCommand and ExecCmd methods
''' </summary>
Public Enum Command
    ' Used to get the version of the CoreScanner
    GET_VERSION = 1000
    ' Used to start receiving events
    REGISTER_FOR_EVENTS
    ' Used to stop receiving events
    UNREGISTER_FOR_EVENTS
    ' Used to get configuration barcodes for Bluetooth pairing
    GET_PAIRING_BARCODE = &H3ED
    ''' <summary>
    ''' Hex literals are decimal codes: &amp;H5DC is 1500, &amp;H7DB is 2011, &amp;H1388 is 5000.
    ''' </summary>
    CLAIM_DEVICE = &H5DC
    RELEASE_DEVICE
    DEVICE_PULL_TRIGGER = &H7DB
    DEVICE_RELEASE_TRIGGER
    SCAN_DISABLE
    SCAN_ENABLE
    DEVICE_CAPTURE_IMAGE = &HBB8
    DEVICE_CAPTURE_BARCODE = &HDAC
    DEVICE_CAPTURE_VIDEO = &HFA0
    ' Used to get attribute values from CoreScanner
    ATTR_GETALL = &H1388
    ''' <summary>
    ''' GET and GETNEXT take 5001 and 5002 by increment; ATTR_SET skips 5003.
    ''' </summary>
    ATTR_GET = &H1389
    ATTR_GETNEXT = &H138A
    ' Used to set attribute values in CoreScanner
    ATTR_SET = &H138C
    ' Used to store attribute values in crypto session in CoreScanner
    ATTR_STORE = &H138D
    GET_DEVICE_TOPOLOGY = &H138E
    START_NEW_FIRMWARE = &H1396
    UPDATE_FIRMWARE = &H1398
    UPDATE_FIRMWARE_FROM_PLUGIN = &H1399
    UPDATE_DECODE_TONE = &H13BA
    ERASE_DECODE_TONE = &H13BB
    ' Used to beep, led actions and for the scan trigger
    SET_ACTION = &H1770
    DEVICE_SET_SERIAL_PORT_SETTINGS = &H17D5
    DEVICE_SWITCH_HOST_MODE = &H1838
    ''' <summary>
    ''' This group restarts at 2000, below the trigger codes 2011 to 2014, so members are not in
    ''' numeric order.
    ''' </summary>
    ABORT_MACROPDF = &H7D0
    ABORT_UPDATE_FIRMWARE
    AIM_OFF
    AIM_ON
    FLUSH_MACROPDF = &H7D5
    SET_PARAMETERS_DEFAULTS = &H7DF
    DEVICE_SET_PARAMETERS
    SET_PARAMETER_PERSISTENCE
    REBOOT_SCANNER = &H7E3
    KEYBOARD_EMULATOR_ENABLE = &H189C
    KEYBOARD_EMULATOR_SET_LOCALE
    KEYBOARD_EMULATOR_GET_CONFIG
    CONFIGURE_DADF = &H1900
    RESET_DADF
    ' Scale Operations
    SCALE_READ_WEIGHT = &H1B58
    SCALE_ZERO_SCALE = &H1B5A
    SCALE_SYSTEM_RESET = &H1B67
End Enum

#Region "USBHostMode ENUM"
''' <summary>
''' The valid host modes to set the current USB host mode type.
''' </summary>
Public Enum USBHostMode As Integer
    ''' <summary>
    ''' Without explicit values, USB_IBMHID is 0 and USB_CDCSerialEmulation is 6; reordering members
    ''' changes each mode's number.
    ''' </summary>
    USB_IBMHID
    USB_IBMTT
    USB_HIDKB
    USB_OPOS
    USB_SNAPIwImaging
    USB_SNAPINoImaging
    USB_CDCSerialEmulation
End Enum
#End Region
