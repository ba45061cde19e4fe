''' <summary>
''' C312 enumerations: sensor kind codes from 1, battery types, download progress states and how a
''' channel's value is encoded.
''' </summary>
Public Enum SENSOR_TYPE_C312 As Byte
    ST_SHT71 = 1
    ST_DS18
    ST_PT100
    ST_MA420
    ST_V05
    ST_V010
    ST_PHOTORES
    ST_ACCEL
    ST_ESTENS
    ST_BATTERY
    ST_STH71_UM
    ST_OXYGEN
    ST_SHT21_TEMPERATURE
    ST_SHT21_HUMIDITY
    ST_TCT
    ST_TCJ
    ST_TCK
    ST_TCN
    ST_V050
    ST_V0500
    ST_LINEAR_UNIV
    ST_PRESS_DIG
    ST_PRESS_ANA
    ST_GAS_DIG
    ST_CO2_ANA
    ST_VOC_ANA
    ST_DIG_LUX
    ''' <summary>
    ''' Numbering jumps to 30 here, so codes 28 and 29 name no sensor kind.
    ''' </summary>
    ST_CHF_FLUX = 30
    ST_AZOTO
    ST_CONTACT
    ST_BATTERY_PERC
    ST_LP8_CO2
    ST_SHT31_TEMP
    ST_SHT31_UR
    ST_K33_CO2
    ST_K33_SH11_T
    ST_K33_SH11_H
End Enum


Public Enum BATTERY_TYPE_C312
    BT_NO
    BT_LIT_NONRIC
    BT_LIT_RIC
End Enum

Public Enum C312_STATO_DOWNLOAD As Byte
    SD_NO
    SD_WAITING
    SD_TRIGGERS
    SD_INCORSO
    SD_FINE
    SD_INFO_CANALI
End Enum

Public Enum CHANNEL_TYPE As Byte
    CT_UNSIGNED_INT
    CT_SIGNED_INT
    ''' <summary>
    ''' 255 marks an absent channel, apart from the two encodings.
    ''' </summary>
    CT_NO_CHANNEL = 255
End Enum
