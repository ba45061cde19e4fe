''' <summary>
''' Normalized works as two flags: 1 means temperature and 2 means pressure, so 3 = 1 + 2 means
''' both. The abilita_ fields are Byte flags and start at 0.
''' </summary>
<Serializable()>
Public Class C118PortataNormalizzata
    Public abilita_press_manual As Byte          ' il valore é espresso in Bar.
    Public abilita_temp_manual As Byte           ' il valore é espresso in Celsius.

    ''' <summary>
    ''' The manual values start at 0, like the analog ranges, until they are set.
    ''' </summary>
    Public manual_pressione As Single
    Public manual_temperature As Single

    'Analogici
    Public pressure_analog_min As Single
    Public pressure_analog_max As Single
    Public temp_analog_min As Single
    Public temp_analog_max As Single

    'pressione normalizzata a 1 bar, temp a 20°C
    '                                0 no normalizzazione
    '                                1 normalizzazione di temperatura
    '                                2 normalizzazione di pressione 
    '                                3 normalizzazione di temperatura e pressione
    Public Normalized As Byte

    Public abilita_auto_mode As Byte
End Class
