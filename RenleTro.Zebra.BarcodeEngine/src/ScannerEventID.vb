'''<summary>
''' The various event types available to subscribe to
'''</summary>
'''
Public Enum ScannerEventID As Integer
    ''' <summary>
    ''' Each value is a single bit, so kinds combine with Or: Barcode Or PNP is 17.
    ''' </summary>
    Subscribe_Barcode = 1
    Subscribe_Image = 2
    Subscribe_Video = 4
    Subscribe_RMD = 8
    Subscribe_PNP = 16
    Subscribe_Other = 32
End Enum
