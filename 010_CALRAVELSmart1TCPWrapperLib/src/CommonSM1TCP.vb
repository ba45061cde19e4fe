''' <summary>
''' The Smart1 TCP counterpart of the wired library's CommonSM1W: the device float conversions,
''' reached through Value or, where the class is imported, directly.
''' A device float is 4 bytes: the exponent (bias 127), then the sign bit with the top 7 fraction
''' bits, then the 16 low fraction bits, high byte first.
''' </summary>
Public Class CommonSM1TCP

    Private Shared _value As New CommonSM1TCP
    Public Shared ReadOnly Property Value() As CommonSM1TCP
        Get
            Return _value
        End Get
    End Property

    Public Shared Function PicFloattoPC(data1() As Byte) As Single
        Dim bits As Integer = ((data1(1) And &H80) << 24) Or (CInt(data1(0)) << 23) Or ((data1(1) And &H7F) << 16) Or (CInt(data1(2)) << 8) Or data1(3)
        Return BitConverter.ToSingle(BitConverter.GetBytes(bits), 0)
    End Function

    Public Shared Sub SinglePCtoPicFloat(ByVal data As Single, ByRef result As Byte())
        Dim bits As Integer = BitConverter.ToInt32(BitConverter.GetBytes(data), 0)
        result = New Byte() {CByte((bits >> 23) And &HFF), CByte(((bits >> 24) And &H80) Or ((bits >> 16) And &H7F)), CByte((bits >> 8) And &HFF), CByte(bits And &HFF)}
    End Sub

End Class
