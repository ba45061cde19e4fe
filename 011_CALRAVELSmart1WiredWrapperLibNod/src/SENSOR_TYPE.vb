''' <summary>
''' Sensor kinds numbered from 1, so zero matches no member.
''' </summary>
Public Enum SENSOR_TYPE As Byte
    ST_URT = 1
    ST_DS18
    ST_PT100
    ST_CRYO
    ST_EST
End Enum
