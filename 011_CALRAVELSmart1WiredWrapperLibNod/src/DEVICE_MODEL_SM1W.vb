Imports CALRAVEL.Metabase
Imports ZabutLegacy.Skye.VariantLib

<DriverMetaDevices("Smart1 Wired CALRAVEL Driver")>
Public Enum DEVICE_MODEL_SM1W As Short
    ''' <summary>
    ''' The only member without DriverMetaDevice.
    ''' </summary>
    DM_UNKNOWN = 0 '        ''DEPRECATED
    <DriverMetaDevice()> DM_ANALOG_PROBE '        '' Sonda Analogica
    <DriverMetaDevice()> DM_DIGITAL_7_IN '        '' Sonda Digitale con 7 ingressi
    <DriverMetaDevice()> DM_RELE '                ''C210
    <DriverMetaDevice()> DM_PT100DL '             ''C204
    <DriverMetaDevice()> DM_METEODL '             '' DataLogger Met. autonomo (Temperatura, Umidita, Vento, ...)
    <DriverMetaDevice()> DM_URT '                 ''Unita Resistiva Trasduttrice C101/C104
    <DriverMetaDevice()> DM_URT_DL '              ''Unita Resistiva Trasduttrice con DataLogger C231
    <DriverMetaDevice()> DM_C116_232 '            ''C116 RS232     
    <DriverMetaDevice()> DM_URT_232 '             ''URT RS232
    <DriverMetaDevice()> DM_C825 '                ''Misuratore di portata C825
    <DriverMetaDevice()> DM_C202DAM '             ''C202 DA-M
    <DriverMetaDevice()> DM_C202DAMW '            ''C202 DA-MW
    <DriverMetaDevice()> DM_D9050 '               ''ARGO D9050
    <DriverMetaDevice()> DM_C2022I2O '            ''C2022I2O
    <DriverMetaDevice()> DM_C2024I '              ''2024I
    <DriverMetaDevice()> DM_C309 '                ''Misuratore di portata C309
    <DriverMetaDevice()> DM_C309P '               ''Misuratore di portata C309P
    <DriverMetaDevice()> DM_C306 '                ''Pluviometro C306
    <DriverMetaDevice()> DM_D125 '                ''D125 Radiomodem USB
    <DriverMetaDevice()> DM_WD '                  ''WD Modbus Wind sensor
    <DriverMetaDevice()> DM_EASYLINK '            ''Easy Link Weather Data
    <DriverMetaDevice()> DM_URT485 '              ''URT RS485 Modbus
    <DriverMetaDevice()> DM_C310 '                ''C310 Digital Analog Converter
    <DriverMetaDevice()> DM_CLF485 '              ''Misuratore di portata CLF485
    <DriverMetaDevice()> DM_C202R2 '              ''Amplificatore a 2 canali C202
    <DriverMetaDevice()> DM_CRF '                 ''RadioForward
    <DriverMetaDevice()> DM_C2024O '              ''2024O
    <DriverMetaDevice()> DM_D9020 '               ''D9020
    <DriverMetaDevice()> DM_C312
    <DriverMetaDevice()> DM_D9040
    ''' <summary>
    ''' These three have values 31-33 but are not distinct hardware.
    ''' </summary>
    <DriverMetaDevice()> DM_C202URT  'fake model for c202
    <DriverMetaDevice()> DM_C202L2  'fake model for c202
    <DriverMetaDevice()> DM_C202MOVE  'fake model for c202
    <DriverMetaDevice()> DM_C312_RADIO_TEST
    <DriverMetaDevice()> DM_C118
    ''' <summary>C510R2: C202R2 variant whose mA/mV input publishes temperature; no device class of its own.</summary>
    DM_C510R2
End Enum
