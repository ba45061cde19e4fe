Namespace Controls
Public Class ucManufacturer
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Event MFSerialNumberChanged(ByVal sn As String)
    ''' <summary>
    ''' Passes the inner box's serial number change on to this panel's host.
    ''' </summary>
    Protected Sub uctManufacturer1_SerialNumberChanged(ByVal sn As String) Handles uctManufacturer1.MFSerialNumberChanged
        RaiseEvent MFSerialNumberChanged(sn)
    End Sub
End Class
End Namespace
