' Data access contract for a list of T: GetList fills a List passed by the caller, and Insert,
' Delete and Update report success. The CompilaParametri hooks bind command parameters, and
' RiempiCampi maps a DataRow onto an item.
Imports System.Data.Common

Public Interface IMyWebColl(Of T)
    Function GetList(ByRef MyList As List(Of T)) As Boolean

    Function Insert(p As T) As Boolean

    Function Delete(p As T) As Boolean

    Function Update(p As T) As Boolean

    Sub RiempiCampi(p As T, ByVal myRow As DataRow)

    Sub CompilaParametriSelect(ByVal Comm As DbCommand)

    Sub CompilaParametriDelete(ByVal p As T, ByVal Comm As DbCommand)
    Sub CompilaParametriInsert(ByVal p As T, ByVal Comm As DbCommand)
    Sub CompilaParametriUpdate(ByVal p As T, ByVal Comm As DbCommand)
End Interface
