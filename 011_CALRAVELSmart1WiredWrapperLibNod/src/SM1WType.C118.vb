''' <summary>
''' C118 channel sensor kinds; NO_SENSOR is 0, and the rest follow in declared order.
''' </summary>
Public Enum SENSOR_TYPE_C118 As Byte
    NO_SENSOR = 0
    QV
    QN
    SHT21_TEMP
    SHT21_HR
    SHT71_TEMP
    SHT71_HR
    DS18
    SHT31_TEMP
    SHT31_HR
    SENS_HDI
    SENS_CSDX
    SENS_SDP810
    SENS_DLH
    SENS_PRESSIONE
    SENS_ANALOG_0_5V
    SENS_ANALOG_0_10V
    SENS_ANALOG_0_20mA
    SENS_ANALOG_4_20mA
    SENS_ANALOG_0_40mA
    SENS_MPXV
End Enum
