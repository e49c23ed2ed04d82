#Region "BarcodeDataType Enumeration"
''' <summary>
''' The symbology type identifier for the bar code data containing in the callback "GeneralXMLEvent"
''' </summary>
Public Enum BarcodeDataType As Integer
    ''' <summary>
    ''' Members without an explicit value take the previous member's value plus one, so Code39 is 1
    ''' and the names count up to MicroPDFCCA at 29, which is why PostNetUS can be set to 30 without
    ''' a gap.
    ''' </summary>
    Unknown = &H0
    Code39
    Codabar
    Code128
    Discrete2of5
    IATA
    Interleaved2of5
    Code93
    UPCA
    UPCE0
    EAN8
    EAN13
    Code11
    Code49
    MSI
    EAN128
    UPCE1
    PDF417
    Code16K

    Code39FullASCII
    UPCD
    Code39Trioptic
    Bookland
    CouponCode
    NW7

    ' 2D Barcodes
    ISBT128
    MicroPDF
    DataMatrix
    QRCode
    MicroPDFCCA

    ' Postal Codes
    PostNetUS = 30
    ''' <summary>
    ''' Counting resumes from PostNetUS, so PlanetCode is 31 and MacroPDF is 40.
    ''' </summary>
    PlanetCode
    Code32
    ISBT128Con
    JapanPostal
    AustralianPostal
    DutchPostal
    MaxiCode
    CanadianPostal
    UKPostal
    MacroPDF
    MicroQRcode = 44
    Aztec

    GS1DatabarRSS14 = 48
    RSSLimited
    GS1DatabarExpandedRSSExpanded

    Scanlet = 55

    UPCA_Plus2Supplemental = 72
    UPCE0_Plus2Supplemental
    EAN8_Plus2Supplemental
    EAN13_Plus2Supplemental
    UPCE1_Plus2Supplemental = 80
    CCAEAN128
    CCAEAN13
    CCAEAN8
    CCARSSExpanded
    CCARSSLimited
    CCARSS14
    CCAUPCA
    CCAUPCE
    CCCEAN128 = 89
    TLC39
    ''' <summary>
    ''' The count restarts at 97 here, so SignatureCapture ends the run at 105.
    ''' </summary>
    CCBEAN128 = 97
    CCBEAN13
    CCBEAN8
    CCBRSSExpanded
    CCBRSSLimited
    CCBRSS14
    CCBUPCA
    CCBUPCE
    SignatureCapture

    Matrix2of5 = 113
    Chinese2of5
    ''' <summary>
    ''' Each Plus5 value is its Plus2 counterpart plus 64; for example, 72 becomes 136 and 80
    ''' becomes 144.
    ''' </summary>
    UPCA_Plus5Supplemental = 136
    UPCE0_Plus5Supplemental
    EAN8_Plus5Supplemental
    EAN13_Plus5Supplemental
    UPCE1_Plus5Supplemental = 144
    MacroMicroPDF = 154
End Enum
#End Region
