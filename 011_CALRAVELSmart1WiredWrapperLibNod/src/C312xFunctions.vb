''' <summary>
''' First command byte of the C312's unsolicited frames, as ServerReceivedData decodes them:
''' 20 data samples, 19 data samples of the 2.03 layout, 2 (with 10) trigger set-up.
''' </summary>
Public Enum C312xFunctions As Byte
    fDati = 20
    fDatiDebug = 19
    fSetTriggers = 2
End Enum
