' Declares two COM-imported interfaces through which managed code reaches an existing COM
' component: one exposes the fields of a single ZA200 record, the other a collection of EDI_ZA200
' objects. Neither has an implementation here, so every call is marshalled to the wrapped COM
' object. Records set up through the first interface enter the collection via Add and come back
' via Item.
Option Explicit On
Option Strict On

Imports zalbeDex
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Namespace zalbeDex
''' <summary>
''' ZA200 | Zahlstatus, Avisierung einer Zahlung
''' </summary>
<ComImport>
<Guid("99C61261-B8B1-4B81-9F24-1CE68E516F93")>
Public Interface _EDI_ZA200

    ''' <summary>
    ''' Members keep this declaration order because a ComImport interface binds each member to a
    ''' vtable slot by position, so inserting or reordering members would call the wrong slot on the
    ''' COM object.
    ''' </summary>
    <DispId(1610809381)>
    Sub Clear()

    ''' <summary>
    ''' The counter is a 16-bit Short, so only values from -32768 to 32767 can be passed.
    ''' </summary>
    <DispId(1745027108)>
    Property ZA_Belegezaehler() As Short

    <DispId(1745027107)>
    Property ZA_DOKTYP() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027106)>
    Property ZA_DOKNAME() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027105)>
    Property ZA_DOKNR() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' Each of the five numbered groups pairs BSTR qualifiers (KZBETRAGn, KZDATUMn) with a Double
    ''' amount and a reference code and number. Group 1 is the only one interleaved with the five
    ''' DOKDATUM strings.
    ''' </summary>
    <DispId(1745027104)>
    Property ZA_KZBETRAG1() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027103)>
    Property ZA_BETRAG1() As Double

    <DispId(1745027102)>
    Property ZA_KZDATUM1() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' Dates travel as BSTR strings, not Date values, so this layer does no date conversion.
    ''' </summary>
    <DispId(1745027101)>
    Property ZA_DOKDATUM1() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027100)>
    Property ZA_DOKDATUM2() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027099)>
    Property ZA_DOKDATUM3() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027098)>
    Property ZA_DOKDATUM4() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027097)>
    Property ZA_DOKDATUM5() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027096)>
    Property ZA_REFERENZCODE1() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027095)>
    Property ZA_REFERENZNR1() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027094)>
    Property ZA_KZBETRAG2() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027093)>
    Property ZA_BETRAG2() As Double

    <DispId(1745027092)>
    Property ZA_KZDATUM2() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027091)>
    Property ZA_REFERENZCODE2() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027090)>
    Property ZA_REFERENZNR2() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027089)>
    Property ZA_KZBETRAG3() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027088)>
    Property ZA_BETRAG3() As Double

    <DispId(1745027087)>
    Property ZA_KZDATUM3() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027086)>
    Property ZA_REFERENZCODE3() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027085)>
    Property ZA_REFERENZNR3() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027084)>
    Property ZA_KZBETRAG4() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027083)>
    Property ZA_BETRAG4() As Double

    <DispId(1745027082)>
    Property ZA_KZDATUM4() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027081)>
    Property ZA_REFERENZCODE4() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027080)>
    Property ZA_REFERENZNR4() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027079)>
    Property ZA_KZBETRAG5() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027078)>
    Property ZA_BETRAG5() As Double

    <DispId(1745027077)>
    Property ZA_KZDATUM5() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027076)>
    Property ZA_REFERENZCODE5() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027075)>
    Property ZA_REFERENZNR5() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027074)>
    Property ZA_Memo() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027073)>
    Property ZA_Fehlernummer() As Integer

    <DispId(1745027072)>
    Property ZA_Fehlertext() As <MarshalAs(UnmanagedType.BStr)> String

    ''' <summary>
    ''' Unlike the other properties, this one marshals a COM interface pointer typed from
    ''' OLSysIInterop90 rather than a value.
    ''' </summary>
    <DispId(1745027111)>
    Property UserProperties() As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.UserPropertyCollection

End Interface

''' <summary>
''' This collection interface exchanges EDI_ZA200 objects with the COM side through Add and Item.
''' </summary>
<ComImport>
<Guid("CF336423-D96C-4807-8848-2C727FE6ACE2")>
Public Interface _EDI_ZA200Col

    ''' <summary>
    ''' ByRef with In and Out lets the COM object write a reference back into ILx, so ILx may refer
    ''' to another object once Add returns.
    ''' </summary>
    <DispId(1610809345)>
    Sub Add(<[In], Out, MarshalAs(UnmanagedType.Interface)> ByRef ILx As EDI_ZA200)

    <DispId(1610809346)>
    Sub Remove(<[In]> lIndex As Integer)

    <DispId(1610809347)>
    Function Count() As Integer

    ''' <summary>
    ''' Default lets callers write col(i) in place of col.Item(i).
    ''' </summary>
    <DispId(1745027072)>
    Default ReadOnly Property Item(<[In]> Index As Integer) As <MarshalAs(UnmanagedType.Interface)> EDI_ZA200

    <DispId(1610809348)>
    Sub Clear()

    ''' <summary>
    ''' The enumerator comes back as a raw IUnknown Object, so callers must cast it to an enumerator
    ''' interface before use.
    ''' </summary>
    <DispId(1610809349)>
    Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> Object

End Interface

End Namespace
