' Shared helpers for Smart1 Wired data, used through the single instance in Value or as shared
' methods. They compute dew point, unpack offset tenths, convert Single to and from a four-byte
' float with its exponent byte first, scale 16-bit counts to 0-24 mA, name wind sectors and check
' for a USB port. Apart from that instance, only GetSynusoid keeps state.
Imports ZabutLegacy.Castiddana


Public Class CommonSM1W

    Private Shared _value As New CommonSM1W
    Public Shared ReadOnly Property Value() As CommonSM1W
        Get
            Return _value
        End Get
    End Property

    Public Function GetSynusoid() As Double
        ' Start persists between calls, and the first call records the tick. The result is a sine
        ' with a 3-second period over elapsed time, so 0.75 s gives 1.
        Static Start As Integer = 0
        If Start = 0 Then Start = Environment.TickCount
        ' Masking keeps elapsed milliseconds non-negative when TickCount wraps.
        Dim Secs = ((CLng(Environment.TickCount) - Start) And &HFFFFFFFFL) / 1000
        Return Math.Sin(2 * Math.PI * Secs / 3)
    End Function

    Public Function DewPointOf(RelativeHumidity As Single, Temperature As Single, ByRef ret As Single) As Boolean
        Try
            Const A As Double = 17.62
            Const B As Double = 243.12
            ' Magnus formula, where (log10(RH) - 2) / 0.4343 equals ln(RH/100). RH 50 and T 20
            ' give about 9.3. RH of 0 or below yields -Infinity or NaN without throwing.
            Dim Gamma As Single = (A * Temperature / (B + Temperature)) + (Math.Log10(RelativeHumidity) - 2) / 0.4343
            ret = B * Gamma / (A - Gamma)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function UnpackValue(data2 As Byte, data1 As Byte) As Single
        ' data2 is the high byte, so 80 FA gives (33018 - 32768) / 10 = 25.0.
        UnpackValue = ((CSng(data2 * 256 + data1) - 32768) / 10)
    End Function

    Public Shared Function PicFloattoPC(data1() As Byte) As Single
        Dim SegnoNumero As Integer
        Dim Vdata(3) As Byte
        Dim ris As Single
        Dim i, k As Integer
        Dim h As Integer
        ris = 0
        ' Reversing puts exponent byte data1(0) in Vdata(3) and the sign in the top bit of
        ' Vdata(2).
        For i = 0 To 3
            Vdata(i) = data1(3 - i)
        Next

        If Vdata(2) > 127 Then
            SegnoNumero = -1
        Else
            SegnoNumero = 1
        End If

        ' Bit i weighs 2^(i-23) in Vdata(0), 2^(i-15) in Vdata(1) and 2^(i-7) in Vdata(2). Bytes
        ' 7F 40 00 00 decode to 1.5.
        For k = 0 To 1
            For i = 0 To 7
                h = Vdata(k) Mod 2
                Vdata(k) = Vdata(k) \ 2
                If h > 0 Then ris = ris + (Math.Pow(2, ((-1 * (8 - i)) - 8 * (2 - k)) + 1))
            Next
        Next

        For i = 0 To 6
            h = Vdata(2) Mod 2
            Vdata(2) = Vdata(2) \ 2
            If h > 0 Then ris = ris + (Math.Pow(2, (-1 * (7 - i))))
        Next
        PicFloattoPC = SegnoNumero * (1 + ris) * (Math.Pow(2, (Vdata(3) - 127)))
    End Function

    Public Shared Sub SinglePCtoPicFloat(ByVal data As Single, ByRef result As Byte())
        Dim Bits As Integer
        Dim risultato As Single
        Dim MantissaBinaria As Single
        Dim i As Integer
        Dim k As Integer
        Dim MantissaIntera(3) As Short
        ReDim result(3)

        ' Zero leaves the four zero bytes from ReDim.
        If data = 0 Then
            MantissaIntera(0) = 0
            MantissaIntera(1) = 0
            MantissaIntera(2) = 0
            MantissaIntera(3) = 0
            Exit Sub
        End If

        If data < 0 Then
            Bits = 128
        Else
            Bits = 0
        End If
        data = Math.Abs(data)

        risultato = (Math.Log(data) / Math.Log(2))
        ' Int floors, so 1.5 gives exponent 0 and fraction 0.5. That sets 64 in byte 2, giving 7F
        ' 40 00 00.
        MantissaIntera(3) = Int(risultato)
        MantissaBinaria = data / Math.Pow(2, MantissaIntera(3))
        MantissaBinaria = MantissaBinaria - 1
        For i = 6 To 0 Step -1
            MantissaBinaria = MantissaBinaria * 2
            If MantissaBinaria >= 1 Then
                MantissaBinaria = MantissaBinaria - 1
                MantissaIntera(2) = MantissaIntera(2) + (Math.Pow(2, i))
            End If
        Next

        ' Bytes 1 then 0 take 16 more bits, and any leftover fraction is dropped, not rounded.
        For k = 1 To 0 Step -1
            For i = 7 To 0 Step -1
                MantissaBinaria = MantissaBinaria * 2
                If MantissaBinaria >= 1 Then
                    MantissaBinaria = MantissaBinaria - 1
                    MantissaIntera(k) = MantissaIntera(k) + (Math.Pow(2, i))
                End If
            Next
        Next

        MantissaIntera(2) = MantissaIntera(2) + Bits
        MantissaIntera(3) = MantissaIntera(3) + 127
        For k = 0 To 3
            result(3 - k) = MantissaIntera(k)
        Next
    End Sub

    Public Function BitToMA(Bit As Single) As Single
        ' 65535 counts is 24 mA, so 43690 gives 16 mA.
        Return Bit * 24.0 / 65535.0
    End Function

    Public Function MAToBit(mA As Single) As Single
        Return mA / 24.0 * 65535.0
    End Function

    Public Function WindDirectionToString(value As Double) As String
        ' Only exact values 0-15 match, so 1.5 gives ERROR.
        Select Case value
            Case 0 : Return "N"
            Case 1 : Return "NNE"
            Case 2 : Return "NE"
            Case 3 : Return "ENE"
            Case 4 : Return "E"
            Case 5 : Return "ESE"
            Case 6 : Return "SE"
            Case 7 : Return "SSE"
            Case 8 : Return "S"
            Case 9 : Return "SSO"
            Case 10 : Return "SO"
            Case 11 : Return "OSO"
            Case 12 : Return "O"
            Case 13 : Return "ONO"
            Case 14 : Return "NO"
            Case 15 : Return "NNO"
        End Select
        Return "ERROR"
    End Function

    Public Function DetectSerialUSB(iPortName As String) As Boolean
        Dim ret As Boolean = False
        Dim srs As New CommSerials
        srs.Load()
        ' Only the first substring match is checked, so COM1 may match COM10 first. Only "USB" or
        ' "usb" counts.
        For Each sr As CommSerial In srs
            If (sr.PortNameAndDescription.Contains(iPortName)) Then
                If (sr.PortNameAndDescription.Contains("USB") Or sr.PortNameAndDescription.Contains("usb")) Then
                    ret = True
                End If
                Exit For
            End If
        Next
        Return ret
    End Function

End Class
