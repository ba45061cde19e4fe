''' <summary>
''' Alarm enumerations: signal levels from off to critical, the measured quantities an alarm can
''' watch, alarm slots and enable modes.
''' </summary>
Public Enum ALARM_SIGNALING As Byte
    AL_SIGN_OFF
    AL_SIGN_LOW
    AL_SIGN_MED
    AL_SIGN_HIGH
    AL_SIGN_CRITICAL
End Enum

Public Enum AL_DATA_TYPE As Integer
    ''' <summary>
    ''' Values here are implicit, so inserting a member renumbers every later one.
    ''' </summary>
    AL_UMIDIT
    AL_TEMP_SHT71
    AL_TEMP1_DS18
    AL_TEMP2_DS18
    AL_X
    AL_Y
    AL_Z
    AL_PHOTORES
    AL_BATT
    AL_V05
    AL_V010
    AL_MA420
    AL_ESTENS1
    AL_ESTENS2
    AL_TEMP_PT100
    AL_OFFSET_SENSOR_ENUM
    ''' <summary>NTC thermistor channel, read unsigned by C312 DecodeInt16ToSingle.</summary>
    SENSOR_TYPE_NTC_THERMISTOR
End Enum

Public Enum ALARM_FSAD As Byte
    FSAD_NONE
    FSAD_ALARM_1
    FSAD_ALARM_2
End Enum

Public Enum ALARM_SETTINGS As Byte
    ''' <summary>
    ''' Values here are explicit: inverted is 3, and 2 is unused.
    ''' </summary>
    AS_DISABLED = 0
    AS_NORMAL = 1
    AS_INVERTED = 3
End Enum
