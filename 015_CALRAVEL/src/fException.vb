''' <summary>
''' Declares an empty Friend class, visible only inside this assembly.
''' </summary>
Friend Class fException

End Class
