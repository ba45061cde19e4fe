' A serializable bag of controller parameters with no behaviour. Defaults are zero except
' DurataSecs 60, LivelloPresenza 100, StepValue 3, Out2Offset 30 and Out2Limit 70.
Imports ZabutLegacy

Namespace Vars
    <Serializable()> Public Class Controller
        Public Property Setpoint As Single = 0
        Public Property Timeout As Integer = 0
        Public Property Isteresi As Single = 0
        Public Property Mode As Integer = 0
        Public Property DurataSecs As Integer = 60
        Public Property TempoIgnoraSecs As Integer = 0
        Public Property LivelloPresenza As Single = 100!
        Public Property LivelloAssenza As Single = 0
        Public Property StepValue As Single = 3
        Public Property Out2Offset As Single = 30.0
        Public Property Out2Limit As Single = 70.0
    End Class
End Namespace
