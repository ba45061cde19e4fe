Namespace Global.CALRAVEL.Vars
    ''' <summary>
    ''' Vars that the C312's 2.03 sample decoder (EnqueueSamples203) fills: the first sample, the
    ''' following channels from ADV1 on, battery level and radio signal.
    ''' </summary>
    Public Enum ID
        T0 = Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.VARS_SM1W.VAR_DL_CHANNEL1
        ADV1 = Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.VARS_SM1W.VAR_DL_CHANNEL2
        BATTERY_LEVEL = Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.VARS_SM1W.VAR_BATTERY_STATUS
        RADIO_SIGNAL = Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.VARS_SM1W.VAR_RSSI
    End Enum
End Namespace
