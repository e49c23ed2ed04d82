#Region "Action Enumeration"
''' <summary>
''' Action commands supported in the ExecCommand and SetAction methods
''' </summary>
Public Enum ActionCommand As Byte

    ' Turn On Beeper
    ONE_HIGH_SHORT_BEEP = &H0
    ''' <summary>
    ''' Unvalued members count up by one from zero: high short beeps are 0 to 4, low short beeps 5
    ''' to 9.
    ''' </summary>
    TWO_HIGH_SHORT_BEEPS
    THREE_HIGH_SHORT_BEEPS
    FOUR_HIGH_SHORT_BEEPS
    FIVE_HIGH_SHORT_BEEPS

    ' Turn On Beeper (1050Hz)
    ONE_LOW_SHORT_BEEP
    TWO_LOW_SHORT_BEEPS
    THREE_LOW_SHORT_BEEPS
    FOUR_LOW_SHORT_BEEPS
    FIVE_LOW_SHORT_BEEPS

    ' Turn On Beeper - long tone
    ONE_HIGH_LONG_BEEP
    TWO_HIGH_LONG_BEEPS
    THREE_HIGH_LONG_BEEPS
    FOUR_HIGH_LONG_BEEPS
    FIVE_HIGH_LONG_BEEPS

    ' Turn On Beeper (1050 Hz - long tone)
    ONE_LOW_LONG_BEEP
    TWO_LOW_LONG_BEEPS
    THREE_LOW_LONG_BEEPS
    FOUR_LOW_LONG_BEEPS
    FIVE_LOW_LONG_BEEPS

    ' Turn On Beeper - warble (2300Hz, 1050Hz)
    FAST_WARBLE_BEEP
    SLOW_WARBLE_BEEP

    ''' <summary>
    ''' The count continues at 22 and ends at 26; inserting a member shifts every later beep code.
    ''' </summary>
    HIGH_LOW_BEEP
    LOW_HIGH_BEEP
    HIGH_LOW_HIGH_BEEP
    LOW_HIGH_LOW_BEEP
    HIGH_HIGH_LOW_LOW_BEEP

    ' GREEN Led ON 
    GREEN_LED_ON = &H2A
    ' GREEN Led OFF
    GREEN_LED_OFF

    ' YELLOW Led ON
    YELLOW_LED_ON = &H2D
    ' YELLOW Led OFF
    YELLOW_LED_OFF

    ' RED Led ON
    RED_LED_ON = &H2F
    ' RED Led OFF 
    RED_LED_OFF

End Enum
#End Region
