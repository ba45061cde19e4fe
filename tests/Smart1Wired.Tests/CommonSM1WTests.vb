''' <summary>The device value conversions of CommonSM1W.</summary>
Public Class CommonSM1WTests
    <Fact>
    Public Sub DeviceFloatsDecodeAndEncode()
        ' exponent byte first (bias 127), then sign and fraction: 1.5 * 2^1
        Assert.Equal(3.0F, CommonSM1W.PicFloattoPC({&H80, &H40, 0, 0}))
        ' Each value is encoded and then decoded, and must match the original to 4 decimal places.
        For Each value In {-12.75F, 0.1F, 1013.25F}
            Dim b As Byte() = Nothing
            CommonSM1W.SinglePCtoPicFloat(value, b)
            Assert.Equal(value, CommonSM1W.PicFloattoPC(b), 4)
        Next
    End Sub

    <Fact>
    Public Sub DewPointWindAndCurrentConversions()
        Dim dew As Single
        ' At 100 % humidity the dew point equals the temperature, so the first argument is the
        ' humidity and the second the temperature in °C.
        Assert.True(CommonSM1W.Value.DewPointOf(100, 20, dew))
        Assert.Equal(20.0F, dew, 1)
        Assert.True(CommonSM1W.Value.DewPointOf(50, 20, dew))
        ' At 50 % and 20 °C the dew point is 9.3 °C, the same figure the URT tests expect from the
        ' driver.
        Assert.Equal(9.3F, dew, 1)
        ' Whole sector 9 has a name; 2.5, between sectors, gives "ERROR".
        Assert.Equal("SSO", CommonSM1W.Value.WindDirectionToString(9))
        Assert.Equal("ERROR", CommonSM1W.Value.WindDirectionToString(2.5))
        ' Counts 0 to 65535 span 0 to 24 mA, so half of 65535, 32767.5, is 12 mA, and 24 mA is
        ' 65535.
        Assert.Equal(12.0F, CommonSM1W.Value.BitToMA(32767.5F), 3)
        Assert.Equal(65535.0F, CommonSM1W.Value.MAToBit(24), 1)
    End Sub
End Class
