' Carries a node's trace message to event handlers. The constructor stamps the local time, keeps
' the tag and its description, and formats the message with the given arguments.
Imports ZabutLegacy.Batia
Imports ZabutLegacy.Batia.EnumDesc
Imports ZabutLegacy.Batia.TagDesc
Imports ZabutLegacy.Batia.TraceTag
Namespace Nodes
Partial Public Class InfoNodeEventArgs
    Inherits EventArgs
    Friend Sub New(tag As t, tagDesc As String, msg As String, ParamArray args As String())
        Me.Tag = tag
        Me.TagDescription = tagDesc
        ' String.Format throws a FormatException if msg holds a placeholder such as {0} that has
        ' no matching argument.
        Me.Message = String.Format(msg, args)
        Me.Time = DateTime.Now
    End Sub
    ''' <summary>
    ''' Friend because its type t is a Friend enum; a Public property could not expose it.
    ''' </summary>
    Friend ReadOnly Property Tag As t
    Public ReadOnly Property Time As DateTime

    Public ReadOnly Property TagDescription As String
    Public ReadOnly Property Message As String
End Class
End Namespace
