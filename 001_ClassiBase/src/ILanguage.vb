''' <summary>
''' Lets an implementer receive a cLanguage through UpdateLanguage.
''' </summary>
Public Interface ILanguage
    Sub UpdateLanguage(Lang As cLanguage)

End Interface
