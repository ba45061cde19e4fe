Imports CALRAVEL.Vars

Namespace Tasks
''' <summary>
''' Carries no data besides ActionType TA_GET_DEVICELIST.
''' </summary>
Public Class ParamsServerGetDeviceList
    Inherits ParamsBase

    ''' <summary>
    ''' Tipo dell'azione per il quale la task è abilitata
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ActionType As TASK_ACTION
        Get
            Return TASK_ACTION.TA_GET_DEVICELIST
        End Get

    End Property

End Class
End Namespace
