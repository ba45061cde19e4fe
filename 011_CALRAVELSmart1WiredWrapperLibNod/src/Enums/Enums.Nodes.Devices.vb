Namespace Enums.Nodes.Devices
    ''' <summary>
    ''' Model and var codes the C310 names under these names: its own model, and the two
    ''' datalogger channels it shares with EASYLINK.
    ''' </summary>
    Public Enum eEnumDeviceModel
        EDM_SM1WC310 = DEVICE_MODEL_SM1W.DM_C310
    End Enum

    Public Enum eVarBaseUID
        VAR_LASTSAMPLEL1 = VARS_SM1W.VAR_DL_CHANNEL1
        VAR_LASTSAMPLEL2 = VARS_SM1W.VAR_DL_CHANNEL2
    End Enum
End Namespace
