Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Wawi
Imports zalreTec

''' <summary>
''' COM wrapper for the manager of accruals (Rueckstellungen) and their release postings
''' (Aufloesungen). Guid and ProgId must stay fixed for registered clients.
''' </summary>
<Guid("12b2a80c-1f5a-4a54-b11d-13cba955b000")>
<ComDefaultInterface(GetType(zalreTec._BuchungsManager))>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("zalreTec.BuchungsManager")>
Public Class BuchungsManager
    Implements zalreTec.BuchungsManager

    ''' <summary>
    ''' The helper that every member delegates to. Either constructor sets it and nothing replaces
    ''' it, so all COM calls on one wrapper act on the same helper state.
    ''' </summary>
    Private _realObject As Helper.BuchungsManager

    ''' <summary>
    ''' Parameterless constructor for COM clients that create the object by ProgId. It builds a
    ''' fresh helper.
    ''' </summary>
    Public Sub New()
        _realObject = New Helper.BuchungsManager
    End Sub

    ''' <summary>
    ''' Wraps an existing helper as given. No Nothing check is made here, so the caller decides what
    ''' is wrapped.
    ''' </summary>
    Public Sub New(ByVal realObject As Helper.BuchungsManager)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Lets other wrappers unwrap this object, the same way Initialize unwraps its own arguments.
    ''' </summary>
    Public Function GetRealObject() As Helper.BuchungsManager
        Return _realObject
    End Function

    ''' <summary>
    ''' Disposal goes straight to the helper. The wrapper holds no other resources of its own.
    ''' </summary>
    Public Sub Dispose() Implements zalreTec.BuchungsManager.Dispose
        _realObject.Dispose()
    End Sub

    ''' <summary>
    ''' Each argument is cast to its concrete wrapper class and unwrapped, so the helper receives
    ''' the underlying objects rather than COM interfaces.
    ''' </summary>
    Public Sub Initialize(oMan As OLSysIInterop90.Mandant, oBuchung As OLReweIBuchung90.Buchung, oZkBuchungsErfassung As zalreTec.abaZkBuchungsErfassg) Implements zalreTec.BuchungsManager.Initialize
        ' The capture object must be this assembly's ZusatzkostenBuchungsErfassung wrapper.
        ' Nothing throws at GetRealObject, as do Mandant and Buchung.
        _realObject.Initialize(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oBuchung, Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung).GetRealObject, CType(oZkBuchungsErfassung, ZusatzkostenBuchungsErfassung).GetRealObject)
    End Sub

    ''' <summary>
    ''' Each read builds a new ErrorCollection wrapper around the helper's current error state, so
    ''' two reads give distinct COM objects over the same data.
    ''' </summary>
    Public Property oErrors() As OLSysIInterop90.ErrorCollection Implements zalreTec.BuchungsManager.oErrors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
        Set(ByVal Value As OLSysIInterop90.ErrorCollection)
            ' Assigning Nothing clears the helper's error state. Any other value must be the
            ' Interop90 ErrorCollection wrapper, or the cast fails.
            Dim realItem As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
            If Not Value Is Nothing Then
                realItem = CType(Value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
            End If
            _realObject.Errors = realItem
        End Set
    End Property

    ''' <summary>
    ''' Unlike oErrors in the other wrappers, these getters return Nothing instead of an empty
    ''' wrapper.
    ''' </summary>
    Public ReadOnly Property oBuchung() As OLReweIBuchung90.Buchung Implements zalreTec.BuchungsManager.oBuchung
    Get
        ' A new wrapper is made on every read around whatever Buchung the helper holds at that
        ' moment.
        Dim realItem As Sagede.OfficeLine.Rewe.Buchungsautomat.Buchung = _realObject.Buchung
            If realItem Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Rewe.Buchungsautomat.Interop90.Buchung(realItem)
        End If
    End Get
    End Property

    Public ReadOnly Property oZkBuchungsErfassung() As zalreTec.abaZkBuchungsErfassg Implements zalreTec.BuchungsManager.oZkBuchungsErfassung
    Get
        ' The helper's capture object is rewrapped in this assembly's
        ' ZusatzkostenBuchungsErfassung on each read.
        Dim realItem As Helper.ZusatzkostenBuchungsErfassung = _realObject.ZkBuchungsErfassung
            If realItem Is Nothing Then
                Return Nothing
            Else
                Return New ZusatzkostenBuchungsErfassung(realItem)
        End If
    End Get
    End Property

    Public ReadOnly Property oRueckstellungen() As zalreTec.Buchungen Implements zalreTec.BuchungsManager.oRueckstellungen
        Get
            ' The helper's Buchungen collection is wrapped freshly on each read. The result is
            ' Nothing when the helper holds none.
            Dim realItem As Entities.Buchungen = _realObject.Rueckstellungen
            If realItem Is Nothing Then
                Return Nothing
            Else
                Return New Buchungen(realItem)
            End If
        End Get
    End Property

    Public ReadOnly Property oAufloesungen() As zalreTec.Buchungen Implements zalreTec.BuchungsManager.oAufloesungen
        Get
            ' Follows the same pattern as oRueckstellungen, using the helper's second collection.
            Dim realItem As Entities.Buchungen = _realObject.Aufloesungen
            If realItem Is Nothing Then
                Return Nothing
            Else
                Return New Buchungen(realItem)
            End If
        End Get
    End Property

    ''' <summary>
    ''' All four arguments go to the helper unchanged. The COM caller gets no result back and sees
    ''' the outcome only through the collections or the errors.
    ''' </summary>
    Public Sub CreateAufloesungsBuchungen(rueckstellungsOpId As Integer, betragEw As Decimal, buchungsdatum As Date, opAusbuchen As Boolean) Implements zalreTec.BuchungsManager.CreateAufloesungsBuchungen
        ' The plural form returns nothing. The singular below returns the created item, or Nothing
        ' when none is created.
        _realObject.CreateAufloesungsBuchungen(rueckstellungsOpId, betragEw, buchungsdatum, opAusbuchen)
    End Sub

    Public Function oCreateAufloesungsBuchung(rueckstellungId As Integer, betragEw As Decimal, buchungsdatum As Date) As abaZkRueckstBuItem Implements zalreTec.BuchungsManager.CreateAufloesungsBuchung
        ' When the helper yields Nothing for the given id, amount and date, the COM caller also
        ' gets Nothing rather than an empty item wrapper.
        Dim realItem As Entities.ZusatzkostenRueckstellungsBuchungenItem = _realObject.CreateAufloesungsBuchung(rueckstellungId, betragEw, buchungsdatum)
        If realItem Is Nothing Then
            Return Nothing
        Else
            Return New ZusatzkostenRueckstellungsBuchungenItem(realItem)
        End If

    End Function

    ''' <summary>
    ''' Both methods implement ReadKreditorRueckstellungen, which COM sees as overloads. This one
    ''' has no creditor filter, the next one takes a creditor.
    ''' </summary>
    Public Sub ReadKreditorRueckstellungenBuchung(auchAusgebuchte As Boolean) Implements zalreTec.BuchungsManager.ReadKreditorRueckstellungen
        ' Calls the helper overload without a creditor, whereas the next method passes one
        ' through.
        _realObject.ReadKreditorRueckstellungen(auchAusgebuchte)
    End Sub

    Public Sub ReadKreditorRueckstellungenErfassung(auchAusgebuchte As Boolean, kreditor As String) Implements zalreTec.BuchungsManager.ReadKreditorRueckstellungen
        ' The creditor string goes through COMInteropHelper.HandleString before it reaches the
        ' helper.
        COMInteropHelper.HandleString(kreditor)
        _realObject.ReadKreditorRueckstellungen(auchAusgebuchte, kreditor)
    End Sub

    Public Function ToZusatzkostenRueckstellungenCollection() As abaZkRueckstCol Implements zalreTec.BuchungsManager.ToZusatzkostenRueckstellungenCollection
        ' Always returns a wrapper, with no Nothing check.
        Return New ZusatzkostenRueckstellungenCollection(_realObject.ToZusatzkostenRueckstellungenCollection)
    End Function

    ''' <summary>
    ''' Like the method above, this always wraps the helper's result.
    ''' </summary>
    Public Function ToZusatzkostenRueckstellungsBuchungenCollection() As abaZkRueckstBuCol Implements zalreTec.BuchungsManager.ToZusatzkostenRueckstellungsBuchungenCollection
        Return New ZusatzkostenRueckstellungsBuchungenCollection(_realObject.ToZusatzkostenRueckstellungsBuchungenCollection)
    End Function

    Public Function bValidateAufloesungsbuchungenToBuchungserfassung() As Boolean Implements zalreTec.BuchungsManager.ValidateAufloesungsbuchungenToBuchungserfassung
        ' Passes the helper's Boolean through unchanged. Any details behind a False result are
        ' left to the helper.
        Return _realObject.ValidateAufloesungsbuchungenToBuchungserfassung
    End Function

    Public Sub ReadAufloesungsbuchungenFromBuchungserfassung(erfassungTan As Integer) Implements zalreTec.BuchungsManager.ReadAufloesungsbuchungenFromBuchungserfassung
        ' The COM caller supplies only the TAN. The capture id is whatever GetBuchungsErfassungsId
        ' returns at this moment.
        _realObject.ReadAufloesungsbuchungenFromBuchungserfassung(erfassungTan, _realObject.GetBuchungsErfassungsId)
    End Sub

    Public Sub SaveAufloesungsbuchungenToBuchungserfassung(erfassungTan As Integer) Implements zalreTec.BuchungsManager.SaveAufloesungsbuchungenToBuchungserfassung
        ' Only the TAN is passed here. Unlike the read method above, no capture id is added by the
        ' wrapper.
        _realObject.SaveAufloesungsbuchungenToBuchungserfassung(erfassungTan)
    End Sub

    Public Sub CreateBuchungsErfassungsId() Implements zalreTec.BuchungsManager.CreateBuchungsErfassungsId
        ' The wrapper keeps no id of its own. The id later seen through lGetBuchungsErfassungsId
        ' and by the read method comes from the helper.
        _realObject.CreateBuchungsErfassungsId()
    End Sub

    Public Function lGetBuchungsErfassungsId() As Integer Implements zalreTec.BuchungsManager.GetBuchungsErfassungsId
        ' Reads the helper's current capture id. The read method above asks the helper for this
        ' same value on each call.
        Return _realObject.GetBuchungsErfassungsId
    End Function

    Public Sub RemoveRueckstellungsBuchungsItem(oItem As abaZkRueckstBuItem) Implements zalreTec.BuchungsManager.RemoveRueckstellungsBuchungsItem
        ' The item must be a wrapper from this assembly, or the cast fails.
        _realObject.RemoveRueckstellungsBuchungsItem(CType(oItem, ZusatzkostenRueckstellungsBuchungenItem).GetRealObject)
    End Sub

    ''' <summary>
    ''' Like RemoveRueckstellungsBuchungsItem, this needs this assembly's
    ''' ZusatzkostenRueckstellungenItem wrapper; any other implementation makes the cast throw.
    ''' </summary>
    Public Sub RemoveRueckstellungsOpItem(oItem As abaZkRueckstItem) Implements zalreTec.BuchungsManager.RemoveRueckstellungsOpItem
        _realObject.RemoveRueckstellungsOpItem(CType(oItem, ZusatzkostenRueckstellungenItem).GetRealObject)
    End Sub


End Class
