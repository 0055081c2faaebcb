' Declares the managed side of a COM component so .NET code can call it and receive its callbacks.
' Delegates and an event interface carry the component's MessageBox and Progress notifications: a
' handler writes answers back through ByRef parameters, and Progress can ask for the work to stop
' through bAbort. The remaining interfaces bind collection, property and method calls to the
' component by dispatch id and declaration order. Option Strict Off allows late-bound calls and
' implicit narrowing conversions on the Object and Variant values these members pass.
Option Strict Off
Option Explicit On

Imports belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices


Namespace Global.lorroNix

#Region "Interop Connector"

    ''' <summary>
    ''' Each of the three prefixes has a MessageBox and Progress pair with the same signatures as
    ''' the __PalettenManager delegates, so one handler method fits any of them; [In], Out with
    ''' ByRef lets a handler change lMsg, vntData and nResult and have those values marshalled back
    ''' to the caller.
    ''' </summary>
    Public Delegate Sub __PalManagerImport_MessageBoxEventHandler(<[In], Out> ByRef lMsg As Integer, <[In], Out, MarshalAs(UnmanagedType.Struct)> ByRef vntData As Object, <[In], Out> ByRef nResult As System.Int16)
    ''' <summary>
    ''' lTick against lTicks and nProcess against nProcesses give the position within the current
    ''' step and within the whole run; setting bAbort to True inside the handler is the only way
    ''' shown to report a stop request back to the caller.
    ''' </summary>
    Public Delegate Sub __PalManagerImport_ProgressEventHandler(<[In]> ByVal nProcess As System.Int16, <[In]> ByVal nProcesses As System.Int16, <[In]> ByVal lTick As Integer, <[In]> ByVal lTicks As Integer, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sCurrentStatus As String, <[In], Out> ByRef bAbort As Boolean)

    Public Delegate Sub __PalManagerLager_MessageBoxEventHandler(<[In], Out> ByRef lMsg As Integer, <[In], Out, MarshalAs(UnmanagedType.Struct)> ByRef vntData As Object, <[In], Out> ByRef nResult As System.Int16)
    Public Delegate Sub __PalManagerLager_ProgressEventHandler(<[In]> ByVal nProcess As System.Int16, <[In]> ByVal nProcesses As System.Int16, <[In]> ByVal lTick As Integer, <[In]> ByVal lTicks As Integer, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sCurrentStatus As String, <[In], Out> ByRef bAbort As Boolean)

    Public Delegate Sub __PalManagerManuell_MessageBoxEventHandler(<[In], Out> ByRef lMsg As Integer, <[In], Out, MarshalAs(UnmanagedType.Struct)> ByRef vntData As Object, <[In], Out> ByRef nResult As System.Int16)
    Public Delegate Sub __PalManagerManuell_ProgressEventHandler(<[In]> ByVal nProcess As System.Int16, <[In]> ByVal nProcesses As System.Int16, <[In]> ByVal lTick As Integer, <[In]> ByVal lTicks As Integer, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sCurrentStatus As String, <[In], Out> ByRef bAbort As Boolean)


    ''' <summary>
    ''' InterfaceIsIDispatch makes calls go through IDispatch by DispId, so the ids 1 and 2 must
    ''' match the component's event source, while member order here does not matter.
    ''' </summary>
    <ComImport(),
        InterfaceType(ComInterfaceType.InterfaceIsIDispatch),
        Guid("69D139AE-1A19-49AC-8B51-D13172BCB662")>
    Public Interface __PalettenManager
        ''' <summary>
        ''' PreserveSig keeps the signature exactly as declared instead of rewriting it around an
        ''' HRESULT return value.
        ''' </summary>
        <MethodImpl(MethodImplOptions.PreserveSig Or MethodImplOptions.InternalCall), DispId(1)>
        Sub MessageBox(<[In], Out> ByRef lMsg As Integer, <[In], Out, MarshalAs(UnmanagedType.Struct)> ByRef vntData As Object, <[In], Out> ByRef nResult As System.Int16)
        <MethodImpl(MethodImplOptions.PreserveSig Or MethodImplOptions.InternalCall), DispId(2)>
        Sub Progress(<[In]> ByVal nProcess As System.Int16, <[In]> ByVal nProcesses As System.Int16, <[In]> ByVal lTick As Integer, <[In]> ByVal lTicks As Integer, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sCurrentStatus As String, <[In], Out> ByRef bAbort As Boolean)
    End Interface

    ''' <summary>
    ''' ComEventInterface links these .NET events to the dispatch source interface, so AddHandler
    ''' subscribes a delegate to the matching DispId callback.
    ''' </summary>
    <ComEventInterface(GetType(__PalettenManager), GetType(__PalettenManager))>
    Public Interface __PalettenManager_Event
        Event MessageBox As __PalettenManager_MessageBoxEventHandler
        Event Progress As __PalettenManager_ProgressEventHandler
    End Interface

    Public Delegate Sub __PalettenManager_MessageBoxEventHandler(<[In], Out> ByRef lMsg As Integer, <[In], Out, MarshalAs(UnmanagedType.Struct)> ByRef vntData As Object, <[In], Out> ByRef nResult As System.Int16)
    Public Delegate Sub __PalettenManager_ProgressEventHandler(<[In]> ByVal nProcess As System.Int16, <[In]> ByVal nProcesses As System.Int16, <[In]> ByVal lTick As Integer, <[In]> ByVal lTicks As Integer, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sCurrentStatus As String, <[In], Out> ByRef bAbort As Boolean)


    ''' <summary>
    ''' Without an InterfaceType attribute the interface is treated as dual, so calls bind through
    ''' the vtable: members must keep their declared order, each property taking get and set slots,
    ''' or calls reach the wrong COM slot.
    ''' </summary>
    <ComImport(),
        Guid("FB1A0109-1774-41CD-9DDD-76038A0A551C")>
    Public Interface _obvetorCharge
        <DispId(1745027075)>
        Property charge As <MarshalAs(UnmanagedType.BStr)> String
        <DispId(1745027074)>
        Property lBestandsID As Integer
        ''' <summary>
        ''' UnmanagedType.Currency turns the Decimal into an OLE CURRENCY, a 64-bit integer scaled
        ''' by 10000, so 2.5 crosses the boundary as 25000 and only four decimal places are carried.
        ''' </summary>
        <DispId(1745027073)>
        Property menge As <MarshalAs(UnmanagedType.Currency)> Decimal
        <DispId(1745027072)>
        Property lAnzeigeIndex As Integer
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)>
        Function goGetOLCharge() As <MarshalAs(UnmanagedType.Interface)> OLAbfILager90.ChargenEintrag
    End Interface


    ''' <summary>
    ''' Inheriting IEnumerable lets For Each loop over the collection by way of the shadowed
    ''' GetEnumerator below.
    ''' </summary>
    <ComImport(),
        Guid("E65BE50F-696C-4201-AF5D-CD785AE71ED9")>
    Public Interface _obvetorChargen
        Inherits IEnumerable

        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809345)>
        Sub Add(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oCharge As obvetorCharge)
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809346)>
        Sub gAddFromCollection(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oChargen As OLAbfILager90.ChargenEintraege)
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809347)>
        Function goGetChargenEintraegeCollection() As <MarshalAs(UnmanagedType.Interface)> OLAbfILager90.ChargenEintraege
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)>
        Sub AddWithKey(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oCharge As obvetorCharge, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sKey As String)
        ''' <summary>
        ''' DispId 0 makes item the default member, so chargen(i) from .NET and late-bound callers
        ''' both reach this property.
        ''' </summary>
        <DispId(0)>
        Default ReadOnly Property item(<[In]> ByVal Index As Integer) As <MarshalAs(UnmanagedType.Interface)> obvetorCharge
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809349)>
        Function oItemByKey(<[In], MarshalAs(UnmanagedType.BStr)> ByVal sKey As String) As <MarshalAs(UnmanagedType.Interface)> obvetorCharge
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809350)>
        Function bExists(<[In], MarshalAs(UnmanagedType.BStr)> ByVal sCharge As String) As Boolean
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809351)>
        Sub Remove(<[In]> ByVal lIndex As Integer)
        <DispId(1745027072)>
        ReadOnly Property Count As Integer
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809352)>
        Function Clone() As <MarshalAs(UnmanagedType.Interface)> obvetorChargen
        ''' <summary>
        ''' DispId -4 is the standard new-enum id; the custom marshaler wraps the returned
        ''' IEnumVARIANT as an IEnumerator, and Shadows hides the inherited
        ''' IEnumerable.GetEnumerator with this COM-marshalled version.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), DispId(-4)>
        Shadows Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalType:="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")> IEnumerator
    End Interface


    ''' <summary>
    ''' Dual interface like the ones above, so member order is binding; moMsg and oErrors expose the
    ''' component's message and error objects, and oErrors can also be passed in through
    ''' bInitialize.
    ''' </summary>
    <ComImport(),
        Guid("CE8596A1-893D-4E22-8190-D8B15ECFF456")>
    Public Interface _obvetorIFA
        <DispId(1073938432)>
        Property moMsg As <MarshalAs(UnmanagedType.Interface)> OLAbfIBasic90.AbfMessage
        <DispId(1745027073)>
        ReadOnly Property oErrors As <MarshalAs(UnmanagedType.Interface)> OLSysIInterop90.ErrorCollection
        ''' <summary>
        ''' Returns a Boolean result instead of raising an error; bSilentMode is passed here and
        ''' also held by the bSilentMode property at the end of the interface.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809346)>
        Function bInitialize(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oMan As OLSysIInterop90.Mandant, <[In], MarshalAs(UnmanagedType.Interface)> ByVal oErrors As OLSysIInterop90.ErrorCollection, <[In]> ByVal bSilentMode As Boolean) As Boolean
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809347)>
        Function bInit(<[In]> ByVal lFaBelID As Integer, <[In]> ByVal bMitStuecklisten As Boolean, <[In]> ByVal bMitUnterbaugruppen As Boolean) As Boolean
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)>
        Function bFertigmeldung(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oPal As obvetorPalette) As Boolean
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809349)>
        Function bMaterialEntnahme(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oPal As obvetorPalette, <[In]> ByVal bMitUnterbaugruppen As Boolean) As Boolean
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809350)>
        Function bMaterialEntnahme2() As Boolean
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809351)>
        Function bGesamtfertigmeldung(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oPal As obvetorPalette, <[In]> ByVal bMitUnterbaugruppen As Boolean, <[In]> ByVal bUseOwnStatus As Boolean) As Boolean
        ''' <summary>
        ''' The DateTime is marshalled as an OLE DATE and the base quantity as CURRENCY, so the
        ''' four-decimal limit applies here as well.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809352)>
        Sub AddMenge(<[In], MarshalAs(UnmanagedType.Currency)> ByVal cMengeBasis As Decimal, <[In]> ByVal bMitUnterbaugruppen As Boolean, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sArbeitsplatz As String, <[In]> ByVal dtHerstellungsdatum As DateTime)
        ''' <summary>
        ''' Takes the same arguments as AddMenge plus a leading AbfBelegStueckliste object, which is
        ''' passed through as a COM interface pointer.
        ''' </summary>
        <MethodImpl(MethodImplOptions.InternalCall), DispId(1610809353)>
        Sub AddMengeStck(<[In], MarshalAs(UnmanagedType.Interface)> ByVal oStck As OLAbfIBeleg90.AbfBelegStueckliste, <[In], MarshalAs(UnmanagedType.Currency)> ByVal cMengeBasis As Decimal, <[In]> ByVal bMitUnterbaugruppen As Boolean, <[In], MarshalAs(UnmanagedType.BStr)> ByVal sArbeitsplatz As String, <[In]> ByVal dtHerstellungsdatum As DateTime)
        <DispId(1745027072)>
        Property bSilentMode As Boolean
    End Interface


    ''' <summary>
    ''' Dual interface with a single read-only property that hands back an obvetorPalette interface
    ''' reference.
    ''' </summary>
    <ComImport(),
        Guid("171EE0BC-85D5-42D7-83C4-1D99F3D0BEAB")>
    Public Interface _obvetorKomBeleg
        <DispId(1745027072)>
        ReadOnly Property oMischpalette As <MarshalAs(UnmanagedType.Interface)> obvetorPalette
    End Interface

#End Region

End Namespace
