''' <summary>Tags del core</summary>
<ZabutLegacy.Batia.TraceTags()>
<ZabutLegacy.Batia.EnumDesc("Tags in CALRAVEL")>
Friend Enum t
    ''' <summary>
    ''' Members take values 0 to 6 in declaration order, so inserting a tag shifts every later
    ''' value. Each TagDesc attribute attaches that tag's readable description.
    ''' </summary>
    <ZabutLegacy.Batia.TagDesc("Core Node Runtime Creation")> CoreNodeRuntimeCreation
    <ZabutLegacy.Batia.TagDesc("Core Node Main Thread")> CoreMainThread
    <ZabutLegacy.Batia.TagDesc("Core Connection status")> CoreConnectionStatus
    <ZabutLegacy.Batia.TagDesc("Core Task")> CoreTask
    <ZabutLegacy.Batia.TagDesc("Core Var")> CoreVar
    <ZabutLegacy.Batia.TagDesc("Core Var Read Request")> CoreVarReadRequest
    <ZabutLegacy.Batia.TagDesc("Execution")> Execution
End Enum
