Namespace Vars
    ''' <summary>
    ''' This is the 'object friend' part of VarValue class.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public MustInherit Class VarValue
        Public Value As Object
        MustOverride Sub SetValue(ByVal value As Object)
        Protected Sub New()

        End Sub
    End Class
End Namespace
