' Declares four dual COM interfaces that the runtime binds to existing COM types identified by
' their GUIDs, so .NET code can drive a string collection, its items, a collection of entries and
' those entries. Both collection interfaces offer counting, removal, clearing, a default indexer
' and an enumerator, so VB callers can write coll(i) and loop with For Each. The entry collection
' also carries initialization with a Mandant, lookup by key, error import, counters and saving.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

Namespace drareLia
''' <summary>
''' As a ComImport dual interface, members are called early-bound in declaration order and
''' late-bound by DispId, so reordering members or changing a DispId or the GUID breaks calls into
''' the COM object.
''' </summary>
<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), System.Runtime.InteropServices.Guid("AB6EA2A4-6601-4258-8E06-8DEF49E50ADA")>
Public Interface _abaUIStringCollectionItem
    <DispId(1745027073)>
    ReadOnly Property Key As String
    <DispId(1745027072)>
    Property value As String
End Interface

<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), System.Runtime.InteropServices.Guid("28979C98-3C35-43B3-A8DA-CE81C8D9F2BA")>
Public Interface _abaUIStringCollection
    Inherits System.Collections.IEnumerable
    <DispId(1610809345)>
    Sub Add(ByVal sValue As String)
    <DispId(1610809346)>
    Sub Remove(ByVal Index As Object)
    <DispId(1610809347)>
    Function Count() As Integer
    <DispId(1610809348)>
    Sub Clear()
    <DispId(1745027072)>
    Default ReadOnly Property Item(ByVal Index As Object) As abaUIStringCollectionItem
    ''' <summary>
    ''' DispId -4 is the standard COM enumerator ID used for For Each, and Shadows hides the
    ''' inherited IEnumerable member so that this declaration, with its DispId and slot, is the one
    ''' called.
    ''' </summary>
    <DispId(-4)>
    Shadows Function GetEnumerator() As System.Collections.IEnumerator
End Interface


<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), System.Runtime.InteropServices.Guid("0FAE255D-2200-418F-9F88-89E174391397")>
Public Interface _abaUIProtokollItem

    <DispId(1610809351)>
    Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant)

    <DispId(1610809352)>
    Function bSave() As Boolean

    <DispId(1745027078)>
    Property sCollectionKey As String
    <DispId(1745027077)>
    Property oParent As abaUIProtokoll

    <DispId(1745027076)>
    ReadOnly Property lID As Integer
    <DispId(1745027075)>
    Property sKey() As String
    <DispId(1745027074)>
    Property sMeldung As String
    <DispId(1745027073)>
    Property sSource As String
    <DispId(1745027072)>
    Property lMeldungsTyp As UITraceLevel

End Interface

<System.Runtime.InteropServices.ComImport(), System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual), System.Runtime.InteropServices.Guid("60ECAFA9-FF2C-435E-91D3-BE878B103369")>
Public Interface _abaUIProtokoll
    Inherits System.Collections.IEnumerable

    <DispId(1610809349)>
    Sub Remove(ByVal lIndex As Integer)
    <DispId(1610809350)>
    Sub RemoveByKey(ByVal sKey As String)
    <DispId(1610809351)>
    Sub Clear()
    <DispId(1610809352)>
    Function Count() As Integer

    ''' <summary>
    ''' Entries can be reached by integer position through this default property or by string key
    ''' through oItemByKey.
    ''' </summary>
    <DispId(1745027076)>
    Default ReadOnly Property oItem(ByVal Index As Integer) As abaUIProtokollItem

    <DispId(1745027075)>
    ReadOnly Property oItemByKey(ByVal sKey As String) As abaUIProtokollItem

    <DispId(-4)>
    Shadows Function GetEnumerator() As System.Collections.IEnumerator

    <DispId(1745027074)>
    ReadOnly Property lProtokollID As Integer
    <DispId(1745027073)>
    ReadOnly Property lImportID As Integer
    <DispId(1745027072)>
    ReadOnly Property ProtokollTyp As UIProtokollTypen

    ''' <summary>
    ''' Reports success as a Boolean instead of throwing, so callers must check the result
    ''' themselves.
    ''' </summary>
    <DispId(1610809353)>
    Function Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lProtokollTyp As UIProtokollTypen, ByVal lImportID As Integer, ByVal lProtokollID As Integer) As Boolean
    <DispId(1610809354)>
    Function sGetTableName() As String

    <DispId(1610809355)>
    Sub AppendErrors(ByVal oErrors As OLSysIInterop90.ErrorCollection)

    ''' <summary>
    ''' oAddInfo, oAddWarning and oAddError take only a key and message, while oAddItem also takes a
    ''' source and an explicit UITraceLevel; each returns an item whose properties the caller can
    ''' still set.
    ''' </summary>
    <DispId(1610809356)>
    Function oAddItem(ByVal sKey As String, ByVal sMeldung As String, ByVal sSource As String, ByVal lTyp As UITraceLevel) As abaUIProtokollItem

    <DispId(1610809357)>
    Function oAddInfo(ByVal sKey As String, ByVal sMeldung As String) As abaUIProtokollItem

    <DispId(1610809358)>
    Function oAddWarning(ByVal sKey As String, ByVal sMeldung As String) As abaUIProtokollItem

    <DispId(1610809359)>
    Function oAddError(ByVal sKey As String, ByVal sMeldung As String) As abaUIProtokollItem


    <DispId(1610809360)>
    Function lCountInfos() As Integer
    <DispId(1610809361)>
    Function lCountWarnings() As Integer
    <DispId(1610809362)>
    Function lCountErrors() As Integer

    <DispId(1610809363)>
    Function bSave() As Boolean

End Interface

End Namespace
