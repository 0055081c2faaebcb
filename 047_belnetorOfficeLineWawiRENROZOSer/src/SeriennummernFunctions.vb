' Exposes serial-number operations to COM clients by forwarding each call to shared members of the
' RENROZO SeriennummernFunctions class, and re-raises progress and status events from a wrapped
' instance of that class. Each operation unwraps its interop arguments first. The Mandant becomes
' its real object, the ErrorCollection becomes an ApplicationStateInfo, and the interop item's
' base item is copied into a working RENROZO item. Several item methods copy a Dirty working item
' back into the base item so the COM caller sees the changes, and methods that produce an item
' wrap it in a new interop SeriennummernItem. The wrapped _realObject instance is used only as an
' event source, because every operation calls a shared member directly.
Imports Sagede.OfficeLine
Imports Sagede.OfficeLine.Global_Renamed
Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.Core.Tools.COMInteropHelper
Imports belnetor.OfficeLine.Erweiterungen.SerienNr.Interop


''' <summary>
''' COM registration: ClassInterfaceType.None exposes only the declared default interface and the
''' event source interface. The ProgId and Guid are the identity that registered COM clients bind
''' to, so changing either breaks existing callers.
''' </summary>
<ProgId("abaISerienNr90.SerienNrFunctions"), _
 ComDefaultInterface(GetType(abaISerienNr90._SerienNrFunctions)), _
 ComSourceInterfaces(GetType(abaISerienNr90.__SerienNrFunctions)), _
 System.Runtime.InteropServices.Guid("d2c27af1-608f-4ff2-894c-a415e85c50ed"), _
 ClassInterface(ClassInterfaceType.None)> _
Public Class SeriennummernFunctions
    Implements abaISerienNr90.SerienNrFunctions

    '*******************************************************************************************************************
    '** Realcode
    '*******************************************************************************************************************

#Region "Realcode"

    '******************************************************************************************************************
    '** Objektvariablen
    '******************************************************************************************************************
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions

    '******************************************************************************************************************
    '** Konstruktor
    '******************************************************************************************************************
    Public Sub New()
        ' The default constructor is the one COM activation uses, so it creates its own real
        ' object as the event source.
        MyBase.New()

        ' Assigning the WithEvents field attaches the Handles methods below, so events from this
        ' instance are re-raised to COM.
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions()
    End Sub

    ' Extra constructor for Usage in C#
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions)
        ' Assigning the WithEvents field attaches this object's event handlers to the passed
        ' instance. If Nothing is passed, no events are forwarded.
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Returns the wrapped instance so .NET callers can use it or subscribe to its typed events
    ''' directly.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions
        Return _realObject
    End Function


    '-------------------------------------------------------
    ' Ereignisse Deklarationen
    '-------------------------------------------------------
    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
    ''' <summary>
    ''' Each private event implements the matching member of the COM source interface, while the
    ''' public event beside it keeps a plain parameter list. The pairs must stay in step with the
    ''' interface declaration.
    ''' </summary>
    Private Event MeterInit1 As abaISerienNr90.__SerienNrFunctions_MeterInitEventHandler Implements abaISerienNr90.__SerienNrFunctions_Event.MeterInit
    Public Event MeterUpdate()
    Private Event MeterUpdate1 As abaISerienNr90.__SerienNrFunctions_MeterUpdateEventHandler Implements abaISerienNr90.__SerienNrFunctions_Event.MeterUpdate
    Public Event MeterRemove()
    Private Event MeterRemove1 As abaISerienNr90.__SerienNrFunctions_MeterRemoveEventHandler Implements abaISerienNr90.__SerienNrFunctions_Event.MeterRemove
    Public Event StatusInit(ByVal sText As String)
    Private Event StatusInit1 As abaISerienNr90.__SerienNrFunctions_StatusInitEventHandler Implements abaISerienNr90.__SerienNrFunctions_Event.StatusInit
    Public Event StatusRemove()
    Private Event StatusRemove1 As abaISerienNr90.__SerienNrFunctions_StatusRemoveEventHandler Implements abaISerienNr90.__SerienNrFunctions_Event.StatusRemove

    '-------------------------------------------------------
    ' Ereignis RaisingMeters 
    '-------------------------------------------------------
    Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As MeterInitEventArgs) Handles _realObject.MeterInit
        ' Unpacks the event args into the plain string and count that the COM-style MeterInit
        ' event carries.
        RaiseEvent MeterInit(e.SText, e.LCount)
    End Sub

    Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As MeterUpdateEventArgs) Handles _realObject.MeterUpdate
        ' The args object carries nothing that is forwarded, so the COM event has no parameters.
        RaiseEvent MeterUpdate()
    End Sub

    Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As MeterRemoveEventArgs) Handles _realObject.MeterRemove
        ' Ends the progress meter on the COM side; no data from the args is passed on.
        RaiseEvent MeterRemove()
    End Sub

    '-------------------------------------------------------
    ' Ereignis RaisingStatus 
    '-------------------------------------------------------
    Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As StatusInitEventArgs) Handles _realObject.StatusInit
        ' Only the status text is forwarded from the args.
        RaiseEvent StatusInit(e.SText)
    End Sub

    Private Sub _realObject_StatusRemove(ByVal sender As Object, ByVal e As StatusRemoveEventArgs) Handles _realObject.StatusRemove
        ' Parameterless like the other remove events, so the COM side just clears its status
        ' display.
        RaiseEvent StatusRemove()
    End Sub

#End Region

    '*******************************************************************************************************************
    '** Stimmt mit DemoCode überein
    '*******************************************************************************************************************

#Region "Stimmt mit Demo überein"

    ''' <summary>
    ''' Looks up the current serial-number item for an article, variant ID and optional machine,
    ''' production-order and shift values. It returns Nothing when the real lookup finds none, and
    ''' otherwise returns a new interop wrapper around the found item. The optional values are ByRef
    ''' on this side.
    ''' </summary>
    Public Function goCurrentSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, Optional ByRef sMaschinennummer As String = "", Optional ByRef lFAID As Integer = 0, Optional ByRef lSchichtID As Integer = 0) As abaISerienNrErw90.SerienNrItem Implements abaISerienNr90._SerienNrFunctions.goCurrentSeriennummer
        '-----------------------------------------
        'Objektvariablen
        HandleString(sArtikel)
        ' Only the article and machine strings go through HandleString before forwarding; the
        ' integer IDs go through unchanged.
        HandleString(sMaschinennummer)
        Dim oItem As Erweiterungen.Seriennummern.SeriennummernItem = Nothing
        Dim oSerienNrItem As Seriennummern.SeriennummernItem = Nothing
        ' CType to the concrete Interop90.Mandant throws InvalidCastException if the COM client
        ' passes a Mandant from another implementation. This holds for every method in the class.
        oSerienNrItem = belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.CurrentSeriennummernItem(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sMaschinennummer, lFAID, lSchichtID)
        ' A missing item returns Nothing to COM instead of an empty wrapper.
        If oSerienNrItem Is Nothing Then
            Return Nothing
        End If
        ' The assignment widens the RENROZO item to the Erweiterungen base type that the interop
        ' wrapper's constructor takes.
        oItem = oSerienNrItem

        Return New belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem(oItem)

    End Function

    ''' <summary>
    ''' Builds an example serial number for the given item and returns it as text. A null oErrors
    ''' passes Nothing as the application state instead of a fresh one.
    ''' </summary>
    Public Function gsCreateSeriennummerExample(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As String Implements abaISerienNr90._SerienNrFunctions.gsCreateSeriennummerExample
        Dim oAppState As ApplicationStateInfo
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            ' The real call receives the state object that the caller's ErrorCollection wraps.
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' The item must be an interop SeriennummernItem. A different COM implementation makes
        ' CType throw, and Nothing makes the GetRealObject call fail.
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()
        ' Unqualified SeriennummernItem resolves to the type in the enclosing
        ' Wawi.RENROZO.Seriennummern namespace before any imported namespace. This builds the working
        ' item the real functions take from the caller's base item.
        Dim oItem As New SeriennummernItem(oBaseItem)

        ' The real function works on the working copy oItem, not on the caller's base item.
        Dim result As String = belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.CreateSeriennummerExample(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, oItem, oAppState)

        ' Only a Dirty working copy is written back, so an unchanged item leaves the caller's base
        ' item untouched.
        If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
            oItem.CopyTo(oBaseItem, False, True)
        End If

        Return result
    End Function
    '*******************************************************************************************************************
    '** goCreateSeriennummer
    '*******************************************************************************************************************
    Public Function goCreateSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal sSeriennummerDefault As String, ByVal bNoRecalc As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection, Optional ByVal bEtikettSpool As Boolean = True) As abaISerienNrErw90.SerienNrItem Implements abaISerienNr90._SerienNrFunctions.goCreateSeriennummer
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' As in the other item methods, a null oErrors means the real call receives no state
        ' object at all.
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' Unwraps the caller's interop item. It must have been created by the interop wrapper for
        ' the cast to succeed.
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()

        ' Unlike the insert and set methods, this one never copies the working item back to
        ' oBaseItem. The caller sees the outcome only through the returned item.
        Dim oItem As New SeriennummernItem(oBaseItem)
        Dim oSerienNrItemTemp As Erweiterungen.Seriennummern.SeriennummernItem = Nothing
        Dim oSerienNrItemTempRealObject As SeriennummernItem = Nothing

        '-----------------------------------------
        'Abarbeitung
        oSerienNrItemTempRealObject = belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.CreateSeriennummer(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, oItem, bNoRecalc, oAppState, bEtikettSpool)
        ' A failed creation returns Nothing, not a wrapper around an empty item.
        If (oSerienNrItemTempRealObject Is Nothing) Then
            Return Nothing
        End If

        oSerienNrItemTemp = oSerienNrItemTempRealObject
        ' The returned RENROZO item is widened to the base type and then wrapped, so COM receives
        ' a new interop object distinct from the one passed in.
        Return New belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem(oSerienNrItemTemp)
    End Function

#End Region

    ''' <summary>
    ''' Inserts the serial number described by the item and reports success. Both branches copy a
    ''' Dirty working item back, so changes made by a failed insert also reach the caller's item.
    ''' </summary>
    Public Function gbInsertSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByRef oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements abaISerienNr90._SerienNrFunctions.gbInsertSeriennummer
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' oErrors is ByRef here, but the reference is only read and never replaced.
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' Unwraps the interop item, which must have come from the interop wrapper.
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()

        ' The working item is built from the caller's base item, and the real insert operates on
        ' this copy.
        Dim oItem As New SeriennummernItem(oBaseItem)
        '-----------------------------------------
        'Abarbeitung
        If belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.InsertSeriennummer(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, oItem, oAppState) = True Then
            ' Write-back on success, before reporting True.
            If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
                oItem.CopyTo(oBaseItem, False, True)
            End If
            Return True
        Else
            ' Write-back also on failure, so fields set before the failure are not lost.
            If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
                oItem.CopyTo(oBaseItem, False, True)
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Same flow as gbInsertSeriennummer, with the security application value passed to
    ''' InsertSeriennummer2 as given.
    ''' </summary>
    Public Function gbInsertSeriennummer2(ByVal oMan As OLSysIInterop90.Mandant, ByVal lSecurityApp As abaIRueckBasic90.SECURITY_APPS, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements abaISerienNr90._SerienNrFunctions.gbInsertSeriennummer2
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' Null oErrors again maps to a Nothing state, as in the other item methods.
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' Unwraps the caller's interop item into the base item that the working copy is built
        ' from.
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()

        ' InsertSeriennummer2 works on this copy, and it is written back below only if Dirty.
        Dim oItem As New SeriennummernItem(oBaseItem)
        '-----------------------------------------
        'Abarbeitung
        If belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.InsertSeriennummer2(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lSecurityApp, oItem, oAppState) Then
            ' Write-back when the insert succeeds.
            If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
                oItem.CopyTo(oBaseItem, False, True)
            End If
            Return True
        Else
            ' Write-back even when the insert fails, matching the first insert method.
            If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
                oItem.CopyTo(oBaseItem, False, True)
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Generates a serial number from the item and returns the generated item in a new interop
    ''' wrapper, or Nothing on failure. As with goCreateSeriennummer, the working copy is not
    ''' written back to the caller's item.
    ''' </summary>
    Public Function goGenerateSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNrErw90.SerienNrItem Implements abaISerienNr90._SerienNrFunctions.goGenerateSeriennummer
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' Unwraps the caller's interop item, which must have been created by the interop wrapper.
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()

        ' The generated result comes back as a separate object, not as changes to oItem.
        Dim oItem As New SeriennummernItem(oBaseItem)

        Dim oSerienNrItemTemp As Erweiterungen.Seriennummern.SeriennummernItem = Nothing
        Dim oSerienNrItemTempRealObject As SeriennummernItem = Nothing

        '-----------------------------------------
        'Abarbeitung
        oSerienNrItemTempRealObject = belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.GenerateSeriennummer(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, oItem, oAppState)
        ' A Nothing result from the real generator is passed straight to COM.
        If (oSerienNrItemTempRealObject Is Nothing) Then
            Return Nothing
        Else
            oSerienNrItemTemp = oSerienNrItemTempRealObject
            ' Widening to the base type is needed because the interop wrapper's constructor takes
            ' the Erweiterungen item type.
            Return New belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem(oSerienNrItemTemp)
        End If

    End Function

    ''' <summary>
    ''' Variant of goGenerateSeriennummer that also forwards the security application value. It has
    ''' the same Nothing-on-failure result and no write-back.
    ''' </summary>
    Public Function goGenerateSeriennummer2(ByVal oMan As OLSysIInterop90.Mandant, ByVal lSecurityApp As abaIRueckBasic90.SECURITY_APPS, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNrErw90.SerienNrItem Implements abaISerienNr90._SerienNrFunctions.goGenerateSeriennummer2
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' Unwraps the caller's interop item into the base item that the working copy is built
        ' from.
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()

        ' GenerateSeriennummer2 receives this working copy together with the security application
        ' value.
        Dim oItem As New SeriennummernItem(oBaseItem)

        Dim oSerienNrItemTemp As Erweiterungen.Seriennummern.SeriennummernItem = Nothing
        Dim oSerienNrItemTempRealObject As SeriennummernItem = Nothing

        '-----------------------------------------
        'Abarbeitung
        oSerienNrItemTempRealObject = belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.GenerateSeriennummer2(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lSecurityApp, oItem, oAppState)
        ' Nothing from the real generator is returned unchanged to COM.
        If (oSerienNrItemTempRealObject Is Nothing) Then
            Return Nothing
        Else
            oSerienNrItemTemp = oSerienNrItemTempRealObject
            ' The result is wrapped fresh, so COM receives an object distinct from the one passed
            ' in.
            Return New belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem(oSerienNrItemTemp)
        End If
    End Function

    ''' <summary>
    ''' Assigns a serial number to the article item, optionally forcing a new number, and reports
    ''' success. Only the item, bForceNewSeriennummer and the state reach ArtikelSetSeriennummer. As
    ''' with the insert methods, a Dirty working item is written back on both outcomes.
    ''' </summary>
    Public Function gbArtikelSetSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal oSerienNrItem As abaISerienNrErw90.SerienNrItem, Optional ByVal cSollmengeFA As Decimal = 0D, Optional ByVal bForceNewSeriennummer As Boolean = False, Optional ByVal oErrors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean Implements abaISerienNr90._SerienNrFunctions.gbArtikelSetSeriennummer
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' oErrors is optional here and defaults to Nothing, which becomes a Nothing state.
        If oErrors Is Nothing Then
            oAppState = Nothing
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        Dim oBaseItem As Erweiterungen.Seriennummern.SeriennummernItem = CType(oSerienNrItem, belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem).GetRealObject()
        ' The working copy is what ArtikelSetSeriennummer modifies; the base item changes only
        ' through CopyTo below.
        Dim oItem As New SeriennummernItem(oBaseItem)

        '-----------------------------------------
        'Abarbeitung
        If belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.ArtikelSetSeriennummer(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, oItem, bForceNewSeriennummer, oAppState) = True Then
            ' Write-back on success.
            If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
                oItem.CopyTo(oBaseItem, False, True)
            End If
            Return True
        Else
            ' Write-back on failure too, so partial changes reach the caller's item.
            If CType(oItem, Erweiterungen.Seriennummern.SeriennummernItem).Dirty Then
                oItem.CopyTo(oBaseItem, False, True)
            End If
            Return False
        End If

    End Function

    ''' <summary>
    ''' Releases a serial number, optionally including its pallets. The real call writes its count
    ''' of updated records into the ByRef lCountUpdated for the caller.
    ''' </summary>
    Public Sub gSeriennummerFreigeben(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bMitPaletten As Boolean, ByRef lCountUpdated As Integer, ByRef oErrors As OLSysIInterop90.ErrorCollection) Implements abaISerienNr90._SerienNrFunctions.gSeriennummerFreigeben
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' From here on, a null oErrors gets a fresh ApplicationStateInfo instead of Nothing.
        ' Errors recorded in it are not visible to the caller, because the caller holds no
        ' reference to it.
        If oErrors Is Nothing Then
            oAppState = New ApplicationStateInfo
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' Strings coming from COM go through HandleString before forwarding.
        HandleString(sArtikel)
        HandleString(sSeriennummer)

        ' Two fixed True flags are passed between the serial number and bMitPaletten; COM callers
        ' cannot change them.
        belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.SeriennummerFreigeben(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, True, True, bMitPaletten, lCountUpdated, oAppState)

    End Sub

    ''' <summary>
    ''' Changes the block reason of a serial number, or releases it when bFreigabe is set. The
    ''' update can include pallets and reports the number of updated records through lCountUpdated.
    ''' </summary>
    Public Sub gSeriennummerSperrgrundAendern(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bFreigabe As Boolean, ByVal lSperrgrund As Integer, ByVal sMassnahme As String, ByVal sKommentar As String, ByVal sBezeichnung As String, ByVal bMitPaletten As Boolean, ByRef lCountUpdated As Integer, ByRef oErrors As OLSysIInterop90.ErrorCollection) Implements abaISerienNr90._SerienNrFunctions.gSeriennummerSperrgrundAendern
        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' A null oErrors gets a fresh state object whose errors the caller never sees.
        If oErrors Is Nothing Then
            oAppState = New ApplicationStateInfo
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        '-----------------------------------------
        'Abarbeitung
        HandleString(sArtikel)
        ' Each of the five COM strings goes through HandleString before forwarding.
        HandleString(sSeriennummer)
        HandleString(sBezeichnung)
        HandleString(sMassnahme)
        HandleString(sKommentar)

        ' The text arguments are reordered here. sBezeichnung comes before sMassnahme and
        ' sKommentar, although the COM signature lists it after them. The fixed flags False, True,
        ' True follow sKommentar.
        belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.SeriennummerSperrgrundAendern(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, bFreigabe, lSperrgrund, sBezeichnung, sMassnahme, sKommentar, False, True, True, bMitPaletten, lCountUpdated, oAppState)
    End Sub

    ''' <summary>
    ''' Sets a serial number inactive, optionally including pallets, and returns the real method's
    ''' result. The updated-record count comes back through lCountUpdated.
    ''' </summary>
    Public Function gbSeriennummerInaktivSetzen(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal oErrors As OLSysIInterop90.ErrorCollection, ByVal bMitPaletten As Boolean, ByRef lCountUpdated As Integer) As Boolean Implements abaISerienNr90._SerienNrFunctions.gbSeriennummerInaktivSetzen
        ' Strings are handled before the state is set up, unlike in the other methods; the order
        ' has no effect on the result.
        HandleString(sArtikel)
        HandleString(sSeriennummer)

        '-----------------------------------------
        'Objektvariablen
        Dim oAppState As ApplicationStateInfo
        ' A null oErrors gets a fresh, unreturned state object.
        If oErrors Is Nothing Then
            oAppState = New ApplicationStateInfo
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' The parameter order differs from the other methods: the state comes before bMitPaletten
        ' and lCountUpdated.
        Return belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.SeriennummerInaktivSetzen(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, oAppState, bMitPaletten, lCountUpdated)

    End Function

    ''' <summary>
    ''' Turns a special release on or off for a serial number, optionally including pallets. bAktiv
    ''' and lSonderfreigabe are forwarded together with two fixed True flags.
    ''' </summary>
    Public Sub gSeriennummerSonderfreigabeAendern(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bAktiv As Boolean, ByVal lSonderfreigabe As Integer, ByVal sBezeichnung As String, ByVal bMitPaletten As Boolean, ByVal lCountUpdated As Integer, ByRef oErrors As OLSysIInterop90.ErrorCollection) Implements abaISerienNr90._SerienNrFunctions.gSeriennummerSonderfreigabeAendern
        Dim oAppState As ApplicationStateInfo
        ' A null oErrors gets a fresh state object that is not returned.
        If oErrors Is Nothing Then
            oAppState = New ApplicationStateInfo
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' The serial number, article and description go through HandleString before forwarding.
        HandleString(sSeriennummer)
        HandleString(sArtikel)
        HandleString(sBezeichnung)
        ' The fixed True, True flags sit between sBezeichnung and bMitPaletten in the real call.
        belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.SeriennummerSonderfreigabeAendern(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, bAktiv, lSonderfreigabe, sBezeichnung, True, True, bMitPaletten, lCountUpdated, oAppState)
    End Sub

    ''' <summary>
    ''' Counts the pallets of a serial number. When bFreigabeStatusPruefen is set, lFreigabeStatus
    ''' is forwarded as the status to check. This method takes no error collection.
    ''' </summary>
    Public Function glSeriennummerCountPaletten(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bFreigabeStatusPruefen As Boolean, ByVal lFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS) As Integer Implements abaISerienNr90._SerienNrFunctions.glSeriennummerCountPaletten
        ' Both strings go through HandleString before the count is requested.
        HandleString(sArtikel)
        HandleString(sSeriennummer)
        ' The count comes straight from SeriennummerCountPaletten with no conversion.
        Return belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.SeriennummerCountPaletten(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, bFreigabeStatusPruefen, lFreigabeStatus)

    End Function

    Public Function glSeriennummerCountWEPaletten(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal bFreigabeStatusPruefen As Boolean, ByVal lFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS, ByVal bRekursiv As Object) As Integer Implements abaISerienNr90._SerienNrFunctions.glSeriennummerCountWEPaletten
        Throw New NotImplementedException("Die Funktion 'glSeriennummerCountWEPaletten' ist noch nicht implementiert!")
    End Function


    ''' <summary>
    ''' Links a serial number to a machine or workstation and returns the real method's result. No
    ''' error collection or state object is involved.
    ''' </summary>
    Public Function gbSeriennummerAddArbeitsplatz(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal sMaschinennummer As String) As Boolean Implements abaISerienNr90._SerienNrFunctions.gbSeriennummerAddArbeitsplatz
        ' The article, serial number and machine number all go through HandleString before
        ' forwarding.
        HandleString(sArtikel)
        HandleString(sSeriennummer)

        HandleString(sMaschinennummer)
        ' The Boolean result is returned to COM unchanged.
        Return belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.SeriennummerAddArbeitsplatz(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, sMaschinennummer)
    End Function

    ''' <summary>
    ''' Prints or previews sample labels for a serial number and wraps the real print result in an
    ''' abaSerienNrDruck for COM.
    ''' </summary>
    Public Function gProbenEtikett(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String, ByVal sDrucker As String, ByVal sBericht As String, ByVal nAnzahlEtiketten As Short, ByVal bPreview As Boolean, ByVal bPreviewManuellGesetzt As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNr90.abaSerienNrDruck Implements abaISerienNr90._SerienNrFunctions.gProbenEtikett
        ' The four strings go through HandleString before forwarding.
        HandleString(sArtikel)
        HandleString(sSeriennummer)
        HandleString(sDrucker)
        HandleString(sBericht)
        Dim oAppState As ApplicationStateInfo
        ' A null oErrors gets a fresh state object whose errors the caller never sees.
        If oErrors Is Nothing Then
            oAppState = New ApplicationStateInfo
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If

        ' nAnzahlEtiketten is a Short on the COM side and is forwarded as is.
        ' bPreviewManuellGesetzt is passed on together with bPreview.
        Return New abaSerienNrDruck(belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.ProbenEtikett(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer, sDrucker, sBericht, nAnzahlEtiketten, bPreview, bPreviewManuellGesetzt, oAppState))
    End Function

    ''' <summary>
    ''' Gets the sample labels for the Mandant and wraps the real collection in an
    ''' abaSerienNrDruckCollection, returned through the COM abaSerienNrDruckCol type.
    ''' </summary>
    Public Function gProbenEtiketten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oErrors As OLSysIInterop90.ErrorCollection) As abaISerienNr90.abaSerienNrDruckCol Implements abaISerienNr90._SerienNrFunctions.gProbenEtiketten
        Dim oAppState As ApplicationStateInfo
        ' A null oErrors gets a fresh state object that is not returned.
        If oErrors Is Nothing Then
            oAppState = New ApplicationStateInfo
        Else
            oAppState = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' The wrapper is created around whatever ProbenEtiketten returns; this method does not
        ' check it for Nothing.
        Return New abaSerienNrDruckCollection(belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernFunctions.ProbenEtiketten(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, oAppState))
    End Function

End Class
