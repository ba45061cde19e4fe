Namespace Nodes.Devices
''' <summary> Insieme delle variabili da correntemente da analizzare</summary>
Public Structure DEVICE_VARS_TO_POLL

    ''' <summary>
    ''' A copy of this structure shares the same dictionaries. In a new instance the dictionaries
    ''' are Nothing until they are assigned.
    ''' </summary>
    Public numVarToPollInterval As Integer
    Public m_lstVarsToPollForInterval As Dictionary(Of String, Object)
    Public IntervalSinceStart As Double

    Public numVarToPollChanged As Integer
    Public m_lstVarsToPollForChanged As Dictionary(Of String, Object)

End Structure

End Namespace
