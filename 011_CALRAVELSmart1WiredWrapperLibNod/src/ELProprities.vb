''' <summary>
''' Serializable data classes for one logger unit: its live state, its last sample, its alarm limits
''' and its statistics. RealTimeEL creates its own SamplePacket, cThreshold_2 and cDataReport, so a
''' new instance never holds Nothing in those fields. Each alarm limit in cThreshold has a settings
''' byte. The low two bits hold the alarm type, bit 2 enables the LED and bit 3 enables the buzzer.
''' GetSettings and SetSettings convert between that byte and separate values. ELPrinter reuses
''' cThreshold_2 for its own limits.
''' </summary>
<System.Serializable()> Public Class RealTimeEL
    Public Model As Byte
    ''' <summary>
    ''' Two elements, indices 0 and 1.
    ''' </summary>
    Public RevFirmware(1) As Byte
    Public Channel As Byte
    Public Address As Byte
    Public First As Byte
    Public InstallationMode As Byte
    Public RSSI As Single
    Public SerialNumber As String
    Public TriggerTimeSec As System.UInt32
    Public State As Byte
    Public SensorType As SENSOR_TYPE
    Public ConnectionStatus As Byte
    ''' <summary>
    ''' Each block below has one limit pair and settings pair per channel, typed Byte for battery,
    ''' Single for Dato0/Dato1 and UInt16 for Dato2/Dato3.
    ''' </summary>
    Public LastSample As New SamplePacket
    Public RamSamples As UInt16
    Public FlashSamples As UInt16
    Public ErrorCount As UInt16
    Public PT100 As Single
    Public NegOffset As Byte
    Public PTOffset As Byte
    Public Threshold As cThreshold_2 = New cThreshold_2 'EL
    Public DataReport As cDataReport = New cDataReport    'EL
    Public nStampe As UInt16
End Class

<System.Serializable()> Public Class SamplePacket
    Public TimeStamp As System.DateTime
    Public SensorType As SENSOR_TYPE
    Public BattLevel As Single
    Public Data0 As Single
    Public Data1 As Single
    Public Data2 As Single
    Public Data3 As Single
    Public Data4 As Single
    Public Data5 As Single
    Public Data6 As Single
    Public [Error] As Byte
End Class

<System.Serializable()> Public Class cThreshold
    Public BattLevelAl1 As Byte
    Public BattLevelAl2 As Byte
    Public BattLevelAl1Settings As Byte
    Public BattLevelAl2Settings As Byte

    Public Dato0Al1 As Single
    Public Dato0Al2 As Single
    Public Dato0Al1Settings As Byte
    Public Dato0Al2Settings As Byte

    Public Dato1Al1 As Single
    Public Dato1Al2 As Single
    Public Dato1Al1Settings As Byte
    Public Dato1Al2Settings As Byte

    Public Dato2Al1 As UInt16
    Public Dato2Al2 As UInt16
    Public Dato2Al1Settings As Byte
    Public Dato2Al2Settings As Byte

    Public Dato3Al1 As UInt16
    Public Dato3Al2 As UInt16
    Public Dato3Al1Settings As Byte
    Public Dato3Al2Settings As Byte

    ''' <summary>
    ''' Settings 14 (binary 1110) gives type 2, which becomes 0, with LedEn True and BuzEn True.
    ''' AlarmType comes back as a boxed Byte.
    ''' </summary>
    Sub GetSettings(ByVal Settings As Byte, ByRef AlarmType As Object, ByRef LedEn As Boolean, ByRef BuzEn As Boolean)
        Dim at As Byte

        at = Settings Mod 4
        ' Type 2 is reported as 0, so only 0, 1 and 3 come out.
        If at = 2 Then
            at = 0
        End If
        AlarmType = at

        Dim led As Byte
        Dim buz As Byte

        led = ((Settings >> 2) Mod 2)
        buz = ((Settings >> 3) Mod 2)

        If led = 0 Then
            LedEn = False
        Else
            LedEn = True
        End If

        If buz = 0 Then
            BuzEn = False
        Else
            BuzEn = True
        End If

    End Sub

    ''' <summary>
    ''' Builds the byte from nothing, so earlier bits are discarded. For example, AlarmType 1 with
    ''' LedEn True and BuzEn False gives 4 + 1 = 5, and GetSettings(5) reads back type 1, LED on,
    ''' buzzer off.
    ''' </summary>
    Sub SetSettings(ByRef Settings As Byte, ByVal AlarmType As Object, ByVal LedEn As Boolean, ByVal BuzEn As Boolean)
        Settings = 0

        If BuzEn Then
            Settings = 8
        End If
        If LedEn Then
            Settings += 4
        End If
        ' AlarmType must be in 0 to 3 to stay in its two bits. Larger values carry into the LED
        ' and buzzer bits, and any sum above 255 raises OverflowException.
        Settings += CByte(AlarmType)

    End Sub
End Class

<System.Serializable()> Public Class cThreshold_2
    Inherits cThreshold

    Public BattLevelAl1Back As Byte
    Public BattLevelAl2Back As Byte
    Public BattLevelAl1Count As Byte
    Public BattLevelAl2Count As Byte

    ''' <summary>
    ''' The Dato0 and Dato1 back values start at Single.MinValue, while the Byte and UInt16 back
    ''' values start at zero.
    ''' </summary>
    Public Dato0Al1Back As Single = Single.MinValue
    Public Dato0Al2Back As Single = Single.MinValue
    Public Dato0Al1Count As Byte
    Public Dato0Al2Count As Byte

    Public Dato1Al1Back As Single = Single.MinValue
    Public Dato1Al2Back As Single = Single.MinValue
    Public Dato1Al1Count As Byte
    Public Dato1Al2Count As Byte

    Public Dato2Al1Back As UInt16
    Public Dato2Al2Back As UInt16
    Public Dato2Al1Count As Byte
    Public Dato2Al2Count As Byte

    Public Dato3Al1Back As UInt16
    Public Dato3Al2Back As UInt16
    Public Dato3Al1Count As Byte
    Public Dato3Al2Count As Byte

End Class

''' <summary>
''' The Max, Min and Med fields use the same per-channel types as the limits in cThreshold.
''' </summary>
<System.Serializable()> Public Class cDataReport
    Public BattLevelMax As Byte
    Public BattLevelMin As Byte
    Public BattLevelMed As Byte

    Public Data0Max As Single
    Public Data0Min As Single
    Public Data0Med As Single

    Public Data1Max As Single
    Public Data1Min As Single
    Public Data1Med As Single

    Public Data2Max As UInt16
    Public Data2Min As UInt16
    Public Data2Med As UInt16

    Public Data3Max As UInt16
    Public Data3Min As UInt16
    Public Data3Med As UInt16

End Class

<System.Serializable()> Public Class ELMissionProprities
    Public Door As Boolean
    Public Alarm_delay As Boolean
    Public BuzzerEn As Boolean
    Public Alarm_time As Byte
    Public EraseFlash As Boolean
    Public Rollover As Boolean
    Public Sensibility As Byte
End Class

<System.Serializable()> Public Class ELPrinter
    Public Text1 As String
    Public Text2 As String
    ''' <summary>
    ''' A separate instance from any RealTimeEL.Threshold, so changes here don't affect a unit's own
    ''' limits.
    ''' </summary>
    Public Threshold As cThreshold_2 = New cThreshold_2
    Public Tmax_en As Byte
    Public Hmax_en As Byte
    Public Tmin_en As Byte
    Public Hmin_en As Byte

    Public Tmax_led_en As Byte
    Public Hmax_led_en As Byte
    Public Tmin_led_en As Byte
    Public Hmin_led_en As Byte
End Class
