''' <summary>
''' Names of the var properties the windows read and set through GetVarProp/SetVarProp.
''' </summary>
Public Class Props
    Public Const VarMon As String = "VarMon"
    Public Const Interval As String = "Interval"
End Class
