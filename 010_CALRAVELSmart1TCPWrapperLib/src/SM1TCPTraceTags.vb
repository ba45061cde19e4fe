' Trace tag ids, with descriptions, for driver, task, read and datalogger-read tracing.
Imports ZabutLegacy.Batia

<TraceTags()>
<EnumDesc("Tags in Smart1 TCP Driver Lib")>
Friend Enum SM1TCPTraceTags As Integer
    <TagDesc("SM1TCP Driver")>
    SM1TCPDriverEx = 0
    <TagDesc("SM1TCP Task")>
    SM1TCPTaskEx = 1
    <TagDesc("SM1TCP Read")>
    SM1TCPRead = 2
    <TagDesc("SM1TCP Read Datalogger")>
    SM1TCPReadDatalogger = 3
End Enum
