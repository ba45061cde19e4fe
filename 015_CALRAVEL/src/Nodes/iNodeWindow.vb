' Declares a node window that receives its Node through Init and is then shown modeless or modal.
Imports ZabutLegacy.GfxBasic

Namespace Nodes
Public Interface iNodeWindow
    Sub Init(node As Node)
    Sub Show()
    Sub Show(owner As IWin32Window)
    Sub ShowDialog()
    Sub ShowDialog(owner As IWin32Window)
    Sub Close()

    Event Disposed()
End Interface
End Namespace
