''' <summary>
''' Vars of the C312 probe's accelerometer, oxygen, battery and value channels, fed by
''' DeviceSM1WC312.EnqueueSamples; codes follow VARS_SM1W's last block so the two never meet.
''' </summary>
Public Enum VARS_PRITAVIK
    VAR_G_X = 300
    VAR_G_Y
    VAR_G_Z
    VAR_OXYGEN_PPB
    VAR_OXYGEN_PPM
    VAR_BATT
    VAR_VALUE1
End Enum
