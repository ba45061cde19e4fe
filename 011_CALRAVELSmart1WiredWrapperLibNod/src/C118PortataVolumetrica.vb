''' <summary>
''' The defaults and minimums in the comments are not assigned here. A new instance holds 0 in
''' every field, below several stated minimums, so callers must fill them in.
''' </summary>
<Serializable()>
Public Class C118PortataVolumetrica
    Public FormulaType As Byte                                  '<formula type authorized [mass_flux...]>
    Public coeff_portata As Single                              ' <flow coeff cq>  = 1 default 0.8 min  value > 0
    Public coeff_comprimibilita As Single                       ' <compressibility factor z> = altitudine
    Public diametro_sezione As Single                           ' <conduct diam d>   // [mm] // default=50 min>=10
    Public densita_fluido As Single                             ' <fluid density rof> // [g/cm3] // default=0.997 min>0
    Public fattore_K As Single
End Class
