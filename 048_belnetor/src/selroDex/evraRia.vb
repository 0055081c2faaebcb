' Declares COM interfaces through which managed code reads and writes two kinds of record objects
' and their typed collections. _EDI_IV225 and _EDI_IV200 expose record fields as properties,
' mostly strings marshaled as BSTR, plus one parameterless method each. _EDI_IV200Col and
' _EDI_IV225col hold EDI_IV200 and EDI_IV225 items with add, remove by index, count, clear,
' indexed access and enumeration. Each member call is passed straight to the COM object; no
' managed logic runs here.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Namespace selroDex
''' <summary>
''' Calls go through vtable slots in declaration order, so members must not be reordered, added or dropped,
''' and DispIds must stay as declared.
''' </summary>
<ComImport, Guid("5DC71C75-7299-4EE8-90D0-A9943B8C9857")> Public Interface _EDI_IV225
    <DispId(1610809352)> Sub Clear()
    ''' <summary>
    ''' Property DispIds count down by one per member from IV_VERSION to IV_Fehlertext at
    ''' 1745027072, but UserProperties breaks that run, so an ID can't be worked out from a member's
    ''' position.
    ''' </summary>
    <DispId(1745027079)> Property IV_VERSION As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027078)> Property IV_MENGEN_QUALI As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027077)> Property IV_MENGE As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027076)> Property IV_ME As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027075)> Property IV_EAN_NR As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' IV_Pos_Nr and IV_Fehlernummer are Integer, a 32-bit value in VB.NET, and marshal as plain
    ''' numbers rather than BStr strings.
    ''' </summary>
    <DispId(1745027074)> Property IV_Pos_Nr As Integer
    <DispId(1745027073)> Property IV_Fehlernummer As Integer
    <DispId(1745027072)> Property IV_Fehlertext As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' UserProperties returns an interface pointer typed by the OLSysIInterop90 interop assembly,
    ''' not a string.
    ''' </summary>
    <DispId(1745027082)> Property UserProperties As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.UserPropertyCollection
End Interface

<ComImport, Guid("14A61335-BE0B-4A8B-90C4-0EAD9C168116")> Public Interface _EDI_IV200
    <DispId(1610809364)> Sub Clear_pos()
    <DispId(1745027091)> Property IV_VERSION As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027090)> Property IV_Pos_Nr As Integer
    <DispId(1745027089)> Property IV_U_POS_ANZEIGER As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027088)> Property IV_U_POS_NR As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027087)> Property IV_U_POS_ZUORDNUNG As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027086)> Property IV_EAN_NR As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027085)> Property IV_UPC_NR As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027084)> Property IV_BY_ARTIKEL_NR As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027083)> Property IV_SU_ARTIKEL_NR As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027082)> Property IV_ISBN_NR As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027081)> Property IV_Artikelbezeichnung1 As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027080)> Property IV_Artikelbezeichnung2 As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' Quantities here are Double, while IV_MENGEN_ART is Short, so values written to it must stay
    ''' within -32768 to 32767.
    ''' </summary>
    <DispId(1745027079)> Property IV_MENGE_BESTELL As Double
    <DispId(1745027078)> Property IV_MENGEN_EINHEIT As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027077)> Property IV_MENGEN_ART As Short
    <DispId(1745027076)> Property IV_MENGE_GRATIS As Double
    <DispId(1745027075)> Property IV_MENGE_GELIEF As Double
    <DispId(1745027074)> Property IV_MENGE_QUALIF As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(1745027073)> Property IV_Fehlernummer As Integer
    <DispId(1745027072)> Property IV_Fehlertext As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' This DispId sits above the run 1745027072 to 1745027091 used by the other properties.
    ''' </summary>
    <DispId(1745027094)> Property UserProperties As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.UserPropertyCollection
End Interface

<ComImport, Guid("CE74D0D6-B008-482E-B417-6E72EA997A68")> Public Interface _EDI_IV200Col
    ''' <summary>
    ''' Add takes the record ByRef with In and Out, so the caller's variable may hold a different
    ''' reference after the call returns.
    ''' </summary>
    <DispId(1610809345)> Sub Add(<[In], Out, MarshalAs(UnmanagedType.Interface)> ByRef IVx As EDI_IV200)
    <DispId(1610809346)> Sub Remove(<[In]> ByVal lIndex As Integer)
    ''' <summary>
    ''' Count is declared as a function, so callers write Count() instead of reading a property.
    ''' </summary>
    <DispId(1610809347)> Function Count() As Integer
    <DispId(1610809348)> Sub Clear()
    ''' <summary>
    ''' Item is the default property, so col(i) reads the record at index i; which index comes first
    ''' is decided by the component.
    ''' </summary>
    <DispId(1745027072)> Default ReadOnly Property Item(<[In]> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_IV200
    ''' <summary>
    ''' NewEnum returns the enumerator as a raw IUnknown Object, which the caller must query for an
    ''' enumeration interface before walking the items.
    ''' </summary>
    <DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
End Interface

<ComImport, Guid("D92BCEA4-15DC-45EF-9CC5-E7E07CE83254")> Public Interface _EDI_IV225col
    ''' <summary>
    ''' Every DispId here matches _EDI_IV200Col; only the element type, EDI_IV225, differs.
    ''' </summary>
    <DispId(1610809345)> Sub Add(<[In], Out, MarshalAs(UnmanagedType.Interface)> ByRef IVx As EDI_IV225)
    <DispId(1610809346)> Sub Remove(<[In]> ByVal lIndex As Integer)
    <DispId(1610809347)> Function Count() As Integer
    <DispId(1610809348)> Sub Clear()
    <DispId(1745027072)> Default ReadOnly Property Item(<[In]> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_IV225
    <DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object
End Interface

End Namespace
