Imports ZabutLegacy.Batia
Imports ZabutLegacy.Batia.TraceTagsAttribute
Imports ZabutLegacy.Batia.TagDescAttribute
Imports ZabutLegacy.Batia.EnumDescAttribute

''' <summary>
''' Values follow declaration order from 0, so reordering renumbers the tags.
''' </summary>
<TraceTags>
<EnumDesc("Tags in Smart1 Wired Driver Lib")>
Friend Enum Tags As Integer
    <TagDesc("SM1W Driver")> SM1WDriverEx
    <TagDesc("SM1W Task")> SM1WTaskEx
    <TagDesc("SM1W Read")> SM1WRead
    <TagDesc("SM1W Read Datalogger")> SM1WReadDatalogger
End Enum
