' Builds tab-separated text: AppendInSb adds a value bare to an empty StringBuilder, otherwise
' after a tab, and returns the same builder.
Imports System.Text
Imports System.Windows.Forms

Namespace Globals
    Partial Public NotInheritable Class Lang
#Region "stringBuilder"
        Public Shared Function AppendInSb(ByVal sb As StringBuilder, ByVal s As String) As StringBuilder
            If sb.Length = 0 Then
                sb.Append(s)
            Else
                sb.Append(vbTab)
                sb.Append(s)
            End If
            Return sb
        End Function
#End Region
    End Class
End Namespace
