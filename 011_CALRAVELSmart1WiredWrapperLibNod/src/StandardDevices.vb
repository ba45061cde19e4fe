#Region "PLC DEVICES"


''' <summary>
''' Binary serialization stores these fields by name, so renaming one breaks reading previously
''' serialized data.
''' </summary>
<Serializable> Public Class CLFAlarm
    Public A1L1 As UShort 'A1L1
    Public A1L1type As Byte 'A1L1 type
    Public A2L1 As UShort 'A2L1
    Public A2L1type As Byte 'A2L1 type
    Public A1L2 As UShort 'A1L2
    Public A1L2type As Byte 'A1L2 type
    Public DB1 As UShort
    Public DB2 As UShort
End Class

<Serializable> Public Class CLFPump
    Public Al1 As UShort
    Public Al2 As UShort
    Public Inv As Byte
End Class

#End Region
