' The pictures of the base windows (blank placeholders in Resources.resx).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ButtonInterface32() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ButtonInterface32"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property LeftWizardplusLogo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LeftWizardplusLogo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property services_administrative() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("services_administrative"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
