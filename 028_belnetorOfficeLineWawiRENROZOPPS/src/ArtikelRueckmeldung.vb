Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools

''' <summary>
''' COM wrapper for the stock-count driven material feedback of one article.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldung")>
<ComDefaultInterface(GetType(brileVo._ArtikelRueckmeldung))>
<Guid("5b0e6c2e-8f5e-4f0e-9a43-0a8d2b6f7c11")>
Public Class ArtikelRueckmeldung
    Implements brileVo.ArtikelRueckmeldung

    ''' <summary>
    ''' The wrapped object that every property and method below reads, writes or calls. It is set
    ''' only by the constructors and is never reassigned.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung

    ''' <summary>
    ''' COM clients create the class through its ProgId with this parameterless constructor. It
    ''' builds a fresh underlying object with that object's own defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung()
    End Sub

    ''' <summary>
    ''' Wraps an existing object without copying it. Changes made through this wrapper are therefore
    ''' visible to any other holder of realObject, and the reverse also holds.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung)
        MyBase.New()
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Gives .NET code the exact wrapped instance. The Fertigungsauftraege setter unwraps its
    ''' collection argument the same way.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldung
        Return _realObject
    End Function

    ''' <summary>
    ''' Reads and writes pass straight through to LowerDateLimit, with no check that the value stays
    ''' below dtUpperLimit.
    ''' </summary>
    Public Property dtLowerDateLimit As Date Implements brileVo._ArtikelRueckmeldung.dtLowerDateLimit
        Get
            Return _realObject.LowerDateLimit
        End Get
        Set(value As Date)
            _realObject.LowerDateLimit = value
        End Set
    End Property

    Public Property dtUpperLimit As Date Implements brileVo._ArtikelRueckmeldung.dtUpperLimit
        Get
            Return _realObject.UpperLimit
        End Get
        Set(value As Date)
            _realObject.UpperLimit = value
        End Set
    End Property

    Public Property bNeueManuelleErfassung As Boolean Implements brileVo._ArtikelRueckmeldung.bNeueManuelleErfassung
        Get
            Return _realObject.NeueManuelleErfassung
        End Get
        Set(value As Boolean)
            _realObject.NeueManuelleErfassung = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new interop ErrorCollection around the current Errors of the wrapped
    ''' object. Two reads give different wrapper objects.
    ''' </summary>
    Public ReadOnly Property Errors As OLSysIInterop90.ErrorCollection Implements brileVo._ArtikelRueckmeldung.Errors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property

    Public ReadOnly Property PosType As Integer Implements brileVo._ArtikelRueckmeldung.PosType
        Get
            Return _realObject.PosType
        End Get
    End Property

    Public ReadOnly Property Artikelnummer As String Implements brileVo._ArtikelRueckmeldung.Artikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property AuspraegungID As Integer Implements brileVo._ArtikelRueckmeldung.AuspraegungID
        Get
            Return _realObject.AuspraegungID
        End Get
    End Property

    Public ReadOnly Property Matchcode As String Implements brileVo._ArtikelRueckmeldung.Matchcode
        Get
            Return _realObject.Matchcode
        End Get
    End Property

    Public ReadOnly Property PlatzID As Integer Implements brileVo._ArtikelRueckmeldung.PlatzID
        Get
            Return _realObject.PlatzID
        End Get
    End Property

    Public ReadOnly Property HistorieID As Integer Implements brileVo._ArtikelRueckmeldung.HistorieID
        Get
            Return _realObject.HistorieID
        End Get
    End Property

    Public ReadOnly Property Kurzbezeichnung As String Implements brileVo._ArtikelRueckmeldung.Kurzbezeichnung
        Get
            Return _realObject.Kurzbezeichnung
        End Get
    End Property

    Public ReadOnly Property Lagermengeneinheit As String Implements brileVo._ArtikelRueckmeldung.Lagermengeneinheit
        Get
            Return _realObject.Lagermengeneinheit
        End Get
    End Property

    Public ReadOnly Property Basismengeneinheit As String Implements brileVo._ArtikelRueckmeldung.Basismengeneinheit
        Get
            Return _realObject.Basismengeneinheit
        End Get
    End Property

    ''' <summary>
    ''' Read-only here; the value changes only through SetBestandAlt, which sets it together with
    ''' BestandAltBerechnet.
    ''' </summary>
    Public ReadOnly Property BestandAlt As Decimal Implements brileVo._ArtikelRueckmeldung.BestandAlt
        Get
            Return _realObject.BestandAlt
        End Get
    End Property

    Public ReadOnly Property BestandAltBerechnet As Decimal Implements brileVo._ArtikelRueckmeldung.BestandAltBerechnet
        Get
            Return _realObject.BestandAltBerechnet
        End Get
    End Property

    ''' <summary>
    ''' Unlike BestandNeuBasis, this value can be written from COM, and the value is passed through
    ''' unchanged.
    ''' </summary>
    Public Property BestandNeu As Decimal Implements brileVo._ArtikelRueckmeldung.BestandNeu
        Get
            Return _realObject.BestandNeu
        End Get
        Set(value As Decimal)
            _realObject.BestandNeu = value
        End Set
    End Property

    Public ReadOnly Property BestandNeuBasis As Decimal Implements brileVo._ArtikelRueckmeldung.BestandNeuBasis
        Get
            Return _realObject.BestandNeuBasis
        End Get
    End Property

    Public ReadOnly Property MengeRM As Decimal Implements brileVo._ArtikelRueckmeldung.MengeRM
        Get
            Return _realObject.MengeRM
        End Get
    End Property

    Public ReadOnly Property MengeBasisRM As Decimal Implements brileVo._ArtikelRueckmeldung.MengeBasisRM
        Get
            Return _realObject.MengeBasisRM
        End Get
    End Property

    Public ReadOnly Property DezimalstellenLager As Short Implements brileVo._ArtikelRueckmeldung.DezimalstellenLager
        Get
            Return _realObject.DezimalstellenLager
        End Get
    End Property

    Public ReadOnly Property DezimalstellenBasis As Short Implements brileVo._ArtikelRueckmeldung.DezimalstellenBasis
        Get
            Return _realObject.DezimalstellenBasis
        End Get
    End Property

    Public ReadOnly Property UmrechnungsfaktorLME As Decimal Implements brileVo._ArtikelRueckmeldung.UmrechnungsfaktorLME
        Get
            Return _realObject.UmrechnungsfaktorLME
        End Get
    End Property

    Public ReadOnly Property Chargenpflicht As Boolean Implements brileVo._ArtikelRueckmeldung.Chargenpflicht
        Get
            Return _realObject.Chargenpflicht
        End Get
    End Property

    Public ReadOnly Property Nachweispflicht As Boolean Implements brileVo._ArtikelRueckmeldung.Nachweispflicht
        Get
            Return _realObject.Nachweispflicht
        End Get
    End Property

    Public ReadOnly Property FertigungsauftraegeText As String Implements brileVo._ArtikelRueckmeldung.FertigungsauftraegeText
        Get
            Return _realObject.FertigungsauftraegeText
        End Get
    End Property

    ''' <summary>
    ''' The getter wraps the underlying collection anew on every read. The setter requires the
    ''' ArtikelRueckmeldungFaCol class of this assembly, because the CType fails for any other
    ''' implementation of the interface. It stores the unwrapped collection, not the wrapper.
    ''' </summary>
    Public Property Fertigungsauftraege As brileVo.ArtikelRueckmeldungFaCol Implements brileVo._ArtikelRueckmeldung.Fertigungsauftraege
        Get
            Return New ArtikelRueckmeldungFaCol(_realObject.Fertigungsauftraege)
        End Get
        Set(value As brileVo.ArtikelRueckmeldungFaCol)
            _realObject.Fertigungsauftraege = CType(value, ArtikelRueckmeldungFaCol).GetRealObject()
        End Set
    End Property

    ''' <summary>
    ''' The wrapper class LagerbestaendeHistorieBuchungCol is returned as the interface
    ''' LagerbestHistBuchungCol. A new wrapper is created on each read.
    ''' </summary>
    Public ReadOnly Property LagerbestaendeHistorieBuchungen As brileVo.LagerbestHistBuchungCol Implements brileVo._ArtikelRueckmeldung.LagerbestaendeHistorieBuchungen
        Get
            Return New LagerbestaendeHistorieBuchungCol(_realObject.LagerbestaendeHistorieBuchungen)
        End Get
    End Property

    ''' <summary>
    ''' Each read gives a fresh ArtikelRueckmeldungChCol around the current batch collection.
    ''' Seriennummern below does the same for serial numbers.
    ''' </summary>
    Public ReadOnly Property Chargen As brileVo.ArtikelRueckmeldungChCol Implements brileVo._ArtikelRueckmeldung.Chargen
        Get
            Return New ArtikelRueckmeldungChCol(_realObject.Chargen)
        End Get
    End Property

    Public ReadOnly Property Seriennummern As brileVo.ArtikelRueckmeldungSnCol Implements brileVo._ArtikelRueckmeldung.Seriennummern
        Get
            Return New ArtikelRueckmeldungSnCol(_realObject.Seriennummern)
        End Get
    End Property

    ''' <summary>
    ''' Man must be the Sagede.OfficeLine.Interop90.Mandant class, since the CType needs it to reach
    ''' its wrapped object. Artikelnummer goes through COMInteropHelper.HandleString first, as
    ''' sCharge does in CanPullCharge.
    ''' </summary>
    Public Sub Initialize(ByVal Man As OLSysIInterop90.Mandant, ByVal Artikelnummer As String, ByVal AuspraegungID As Integer, ByVal HistorieID As Integer) Implements brileVo._ArtikelRueckmeldung.Initialize
        COMInteropHelper.HandleString(Artikelnummer)
        _realObject.Initialize(CType(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Artikelnummer, AuspraegungID, HistorieID)
    End Sub

    ''' <summary>
    ''' The ID is passed on unchanged; any check of it is left to the wrapped object.
    ''' </summary>
    Public Sub InitializeLagerplatzDetails(ByVal PlatzID As Integer) Implements brileVo._ArtikelRueckmeldung.InitializeLagerplatzDetails
        _realObject.InitializeLagerplatzDetails(PlatzID)
    End Sub

    ''' <summary>
    ''' All four arguments go through unchanged. The proposed orders then show up in
    ''' Fertigungsauftraege and FertigungsauftraegeText, which read the wrapped object.
    ''' </summary>
    Public Sub ProposeFertigungsauftraege(ByVal LetzteLeerung As Date, ByVal AktuelleLeerung As Date, ByVal bAllLager As Boolean, ByVal MitMengenAufteilung As Boolean) Implements brileVo._ArtikelRueckmeldung.ProposeFertigungsauftraege
        _realObject.ProposeFertigungsauftraege(LetzteLeerung, AktuelleLeerung, bAllLager, MitMengenAufteilung)
    End Sub

    ''' <summary>
    ''' This is the only way to change BestandAlt and BestandAltBerechnet from COM; both are passed
    ''' together in this order.
    ''' </summary>
    Public Sub SetBestandAlt(ByVal BestandAlt As Decimal, ByVal BestandAltBerechnet As Decimal) Implements brileVo._ArtikelRueckmeldung.SetBestandAlt
        _realObject.SetBestandAlt(BestandAlt, BestandAltBerechnet)
    End Sub

    ''' <summary>
    ''' The batch string is prepared as in Initialize. The Boolean result comes straight from the
    ''' wrapped object.
    ''' </summary>
    Public Function CanPullCharge(ByVal sCharge As String, ByVal cMenge As Decimal, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As Boolean Implements brileVo._ArtikelRueckmeldung.CanPullCharge
        COMInteropHelper.HandleString(sCharge)
        Return _realObject.CanPullCharge(sCharge, cMenge, dtDateFrom, dtDateTo)
    End Function

    ''' <summary>
    ''' Pure pass-through: the date computation happens entirely in the wrapped object.
    ''' </summary>
    Public Function GetLowerLimit(ByVal lastLowerLimit As Date) As Date Implements brileVo._ArtikelRueckmeldung.GetLowerLimit
        Return _realObject.GetLowerLimit(lastLowerLimit)
    End Function

    ''' <summary>
    ''' Like GetLowerLimit, this returns the wrapped object's result for the given upper limit
    ''' without change.
    ''' </summary>
    Public Function GetMinimalLowerLimit(ByVal upperLimit As Date) As Date Implements brileVo._ArtikelRueckmeldung.GetMinimalLowerLimit
        Return _realObject.GetMinimalLowerLimit(upperLimit)
    End Function

End Class
