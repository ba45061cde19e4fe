''' <summary>
''' Public fields of a serializable class. If instances are stored with binary serialization,
''' the field names and types are part of the stored format, so renaming or retyping one breaks
''' data saved earlier.
''' </summary>
<Serializable()>
Public Class C118SystemInfo
    ''' <summary>
    ''' The strings start as empty rather than Nothing, so a fresh instance can be read or
    ''' concatenated without a null check.
    ''' </summary>
    Public FirmwareVersion As String = ""                           'v 
    Public HardwareVersion As String = ""                           'v 
    Public Address As Byte = 0                                      'v 

    'inizio blocco standard 
    Public SerialNumber As String = ""                              'v 
    Public SensorType As Byte = 0                                   'v
    Public Channels As Byte = 0                                     'v
    Public VisNorm As Byte = 0                                      'v
    Public VisOut2 As Byte = 0                                      'non letto
    'fine blocco standard

End Class
