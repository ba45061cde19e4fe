Namespace Vars
    ''' <summary>
    ''' Vars of one device read together: the anchor's read task carries the others as linked tasks.
    ''' </summary>
    Public Class Group
        Public AnchorVar As Var
        Public Vars As New List(Of Var)

        Public Shared Operator IsTrue(g As Group) As Boolean
            Return g IsNot Nothing
        End Operator
        Public Shared Operator IsFalse(g As Group) As Boolean
            Return g Is Nothing
        End Operator
    End Class

    Public Class VarDevConfig
        Public Property IsInGroup As Group
    End Class

    Partial Class VarGenericParameters
        Protected Function CloneMe() As Object
            Return MemberwiseClone()
        End Function
    End Class
End Namespace
