' Serializable flags stating whether a variable supports the datalogger and missions.
Namespace Vars
<Serializable()>
Public Structure VarConfig
    Public DataloggerSupported As Boolean
    Public MissionSupported As Boolean

End Structure

End Namespace
