' Exposes three COM-visible wrapper classes: a protocol collection, its entries, and a feedback
' record. Each wrapper forwards most calls to an inner .NET object held in a private field. The
' parameterless constructor creates that inner object, the second constructor adopts an existing
' one, and GetRealObject hands it back so other wrappers can unwrap their arguments. Property
' reads and writes go straight through. Many incoming strings are first passed to
' COMInteropHelper.HandleString, and the MDE document ID travels as a String on the COM side but
' as a parsed Long inside. Inner objects returned to callers get a fresh wrapper on each access,
' and a Nothing from the inner side is returned as Nothing rather than wrapped.
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Shared
Imports Ol = Sagede.OfficeLine


Imports belteBex
''' <summary>
''' ProgId and the fixed Guid are what COM clients bind to, so changing either breaks registered
''' callers. ClassInterfaceType.None means COM sees only the implemented interfaces, with
''' _MdeProtokoll as the default.
''' </summary>
<ProgId("belteBex.MdeProtokoll"), _
Guid("015E8CFE-EFB1-4089-9E76-431CC7302F03"), _
ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(belteBex._MdeProtokoll))> _
Public Class MdeProtokoll
    Inherits VBCollectionBase(Of MdeProtokollItem, belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem)
    Implements belteBex.MdeProtokoll
#Region "private Variablen"
    ''' <summary>
    ''' This field is the only store of protocol data, and the wrapper keeps no copy of its own.
    ''' WithEvents allows the inner object's events to be bound with Handles clauses.
    ''' </summary>
    Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeProtokoll
#End Region

#Region "Konstruktor"
    ''' <summary>
    ''' COM creation through the ProgId needs a public parameterless constructor, so this one builds
    ''' a fresh, empty inner protocol.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeProtokoll
    End Sub

    ''' <summary>
    ''' Wraps an existing inner protocol, as MdeProtokollItem.oParent does. Nothing is not rejected
    ''' here, so a Nothing argument only fails at the first member access.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeProtokoll)
        _realObject = realObject
    End Sub
#End Region

#Region "Reflections"
    ''' <summary>
    ''' Lets .NET code reach the inner protocol directly, bypassing the COM string handling done by
    ''' this wrapper.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeProtokoll
        Return _realObject
    End Function
#End Region

#Region "Properties"
    Public Property lJobID() As Integer Implements belteBex.MdeProtokoll.lJobID
        Get
            Return _realObject.JobID
        End Get
        Set(ByVal value As Integer)
            _realObject.JobID = value
        End Set
    End Property

    ''' <summary>
    ''' The enum value is handed through in both directions, with no conversion written here.
    ''' </summary>
    Public Property lProtokollTyp() As belteBex.MDE_PROTOKOLL_TYPEN Implements belteBex.MdeProtokoll.lProtokollTyp
        Get
            Return _realObject.lProtokollTyp
        End Get
        Set(value As belteBex.MDE_PROTOKOLL_TYPEN)
            _realObject.lProtokollTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes the inner collection twice: once to test for Nothing, once to wrap. Each call
    ''' returns a new wrapper, so two reads of the same key give two distinct COM objects around the
    ''' same inner item.
    ''' </summary>
    Public ReadOnly Property ItemByKey(ByVal key As String) As belteBex.MdeProtokollItem Implements belteBex.MdeProtokoll.ItemByKey
        Get
            If _realObject(key) Is Nothing Then
                Return Nothing
            Else
                Return New MdeProtokollItem(_realObject(key))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Out-of-range behaviour is that of the inner indexer. Nothing comes back only when the inner
    ''' lookup itself yields Nothing.
    ''' </summary>
    Public ReadOnly Property ItemByIndex(ByVal index As Integer) As belteBex.MdeProtokollItem Implements belteBex.MdeProtokoll.ItemByIndex
        Get
            If _realObject(index) Is Nothing Then
                Return Nothing
            Else
                Return New MdeProtokollItem(_realObject(index))
            End If
        End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements belteBex.MdeProtokoll.Count
        Get
            Return _realObject.Count
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Removal acts directly on the inner collection. Wrappers handed out earlier for the removed
    ''' item still reference that inner item.
    ''' </summary>
    Public Sub RemoveByIndex(ByVal index As Integer) Implements belteBex.MdeProtokoll.RemoveByIndex
        _realObject.RemoveAt(index)
    End Sub

    Public Sub RemoveByKey(ByVal key As String) Implements belteBex.MdeProtokoll.RemoveByKey
        _realObject.Remove(key)
    End Sub

    ''' <summary>Fügt einen Eintrag in das Protokoll ein.
    ''' </summary>
    ''' <param name="mdeMachineID">Die Bezeichnung des mobilen Gerätes.</param>
    ''' <param name="mdeSessionID">Die ID der MDE-Session.</param>
    ''' <param name="mdeBelegID">Die MDE-Belegnummer.</param>
    ''' <param name="mdeBelegArt">Die Bezeichnung der MDE-Belegart.</param>
    ''' <param name="mdeBelegKennzeichen">Das MDE Belegkennzeichen.</param>
    ''' <param name="wkz">Statt eines Währungszeichens wird hier die Beschreibung einer Einheit eingetragen.</param>
    ''' <param name="betrag1">Eintrag in Bemerkungsfeld 1</param>
    ''' <param name="betrag2">Eintrag in Bemerkungsfeld 2</param>
    ''' <param name="anzahl1">Eintrag in Bemerkungsfeld 1</param>
    ''' <param name="anzahl2">Eintrag in Bemerkungsfeld 2</param>
    ''' <param name="empfaenger">Eintrag in Bemerkungsfeld 3</param>
    ''' <param name="matchcode">Eintrag in Bemerkungsfeld 4</param>
    ''' <param name="belegjahr">Das Jahr in dem der OfficeLine-Beleg angelegt worden ist.</param>
    ''' <param name="belegdatum">Ist das Datum des Belegs, der in OfficeLine angelegt wurde.</param>
    ''' <param name="belegID">Ist die ID des Belegs, der in OfficeLine angelegt wurde.</param>
    ''' <param name="belegnummer">Ist die Nummer des Belegs, der in OfficeLine angelegt wurde.</param>
    ''' <param name="belegkennzeichen">Ist das Kennzeichen des Belegs, der in OfficeLine angelegt wurde.</param>
    ''' <param name="belegart">Ist die Art des Belegs, der in OfficeLine angelegt wurde.</param>
    ''' <param name="fehlerText">Ist die Beschreibung des Fehlers, der aufgetreten ist.</param>
    ''' <param name="key">Ist der Key für die Collection.</param>
    Public Function Add(ByVal mdeMachineID As String, ByVal mdeSessionID As Integer, ByVal mdeBelegID As String, ByVal mdeBelegArt As String, ByVal mdeBelegKennzeichen As String, ByVal wkz As String, ByVal betrag1 As Decimal, ByVal betrag2 As Decimal, ByVal anzahl1 As Integer, ByVal anzahl2 As Integer, ByVal empfaenger As String, ByVal matchcode As String, ByVal belegjahr As Short, ByVal belegdatum As Date, ByVal belegID As Integer, ByVal belegnummer As String, ByVal belegkennzeichen As String, ByVal belegart As String, ByVal fehlerText As String, ByVal key As String) As belteBex.MdeProtokollItem Implements belteBex.MdeProtokoll.Add
        ' Each string argument is run through HandleString before use, including mdeBelegID before
        ' it is parsed. The Integer, Decimal, Short and Date arguments pass unchanged.
        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeMachineID)
        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegArt)
        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegKennzeichen)
        Sagede.Core.Tools.COMInteropHelper.HandleString(wkz)
        Sagede.Core.Tools.COMInteropHelper.HandleString(empfaenger)
        Sagede.Core.Tools.COMInteropHelper.HandleString(matchcode)
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegnummer)
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegkennzeichen)
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegart)
        Sagede.Core.Tools.COMInteropHelper.HandleString(fehlerText)
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegID)
        ' The inner AddItem receives the MDE document ID as this parsed Long, while COM callers
        ' supply it as a String.
        Dim longMdeBelegID As Long
        ' Long.TryParse with default styles accepts an optional sign and surrounding whitespace: "
        ' 42 " becomes 42 and "-7" becomes -7. Input such as "12a", or a number beyond Long's
        ' range, throws ArgumentException before anything is added.
        If Long.TryParse(mdeBelegID, longMdeBelegID) = False Then
            Throw New ArgumentException("mdeBelegID")
        End If

        ' Arguments are matched to AddItem by position only. Swapping two of the same type, such
        ' as betrag1 and betrag2 or any of the many strings, still compiles but fills the wrong
        ' fields.
        Dim item = _realObject.AddItem(mdeMachineID, mdeSessionID, longMdeBelegID, mdeBelegArt, mdeBelegKennzeichen, wkz, betrag1, betrag2, anzahl1, anzahl2, empfaenger, matchcode, belegjahr, belegdatum, belegID, belegnummer, belegkennzeichen, belegart, fehlerText, key)

        ' A Nothing from AddItem is passed back to the COM caller as Nothing instead of being
        ' wrapped.
        If item Is Nothing Then
            Return Nothing
        Else
            Return New MdeProtokollItem(item)
        End If
    End Function

    ''' <summary>
    ''' The COM Mandant interface is cast to the concrete Interop90 Mandant class to get its inner
    ''' object. A Mandant from another implementing class throws InvalidCastException, and Nothing
    ''' leads to a NullReferenceException on GetRealObject.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdeProtokoll.bInitialize
        Return _realObject.Initialize(CType(man, Ol.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' The Boolean from the inner Save is the only outcome reported to the caller here.
    ''' </summary>
    Public Function bSave() As Boolean Implements belteBex.MdeProtokoll.bSave
        Return _realObject.Save()
    End Function
#End Region

#Region "Collection stuff"
    ''' <summary>
    ''' Shadows hides the base class Clear, so the COM interface member empties the inner collection
    ''' directly.
    ''' </summary>
    Public Shadows Sub Clear() Implements belteBex.MdeProtokoll.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' All three enumerator entry points funnel through here to MyBase.GetEnumerator: the COM
    ''' interface member, the private IEnumerable implementation and the public GetEnumerator.
    ''' </summary>
    Public Shadows Function GetEnumerator1() As IEnumerator Implements belteBex.MdeProtokoll.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    ''' <summary>
    ''' Private explicit implementation, so .NET For Each over IEnumerable takes the same path as
    ''' COM enumeration.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.GetEnumerator1
    End Function

    Public Shadows Function GetEnumerator() As IEnumerator
        Return GetEnumerator1()
    End Function

    ''' <summary>
    ''' Supplies the base class with the inner collection's own enumerator.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' Keyed lookup used by the base class. Unlike ItemByKey, the key goes through HandleString
    ''' before the inner indexer sees it.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return _realObject(key)
        End Get
    End Property

    ''' <summary>
    ''' Returns the inner collection itself as the IList, so the base class operates on the live
    ''' list and not on a snapshot.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem)
        Get
            Return _realObject
        End Get
    End Property
#End Region

End Class

''' <summary>
''' COM identity of the entry wrapper. As with the collection, only the implemented interfaces are
''' visible, with _MdeProtokollItem as the default.
''' </summary>
<ProgId("belteBex.MdeProtokollItem"), _
Guid("BE818C1D-0818-4A9C-BDC0-9541E5914424"), _
ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(belteBex._MdeProtokollItem))> _
    Public Class MdeProtokollItem
    Implements belteBex.MdeProtokollItem
#Region "private Variablen"
    ''' <summary>
    ''' The single store of the entry's data. Unlike the collection's field, it is not declared
    ''' WithEvents.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem
#End Region

#Region "Konstruktor"
    ''' <summary>
    ''' Used for COM creation through the ProgId. It builds a standalone inner item rather than
    ''' taking one from a protocol.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem)
        _realObject = realObject
    End Sub
#End Region

#Region "Reflections"
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeProtokollItem
        Return _realObject
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Wraps the inner Parent in a new MdeProtokoll on every read, through the wrapping
    ''' constructor. It returns Nothing when the inner item reports no parent.
    ''' </summary>
    Public ReadOnly Property oParent() As belteBex.MdeProtokoll Implements belteBex.MdeProtokollItem.oParent
        Get
            If _realObject.Parent Is Nothing Then
                Return Nothing
            Else
                Return New MdeProtokoll(_realObject.Parent)
            End If
        End Get
    End Property

    '31.01.07 Memotyp oParent.lProtokollTyp in Schnittstelle gab GPF bei Aufruf
    'Es wurde wegen GPF dann statt oParent.lProtokollTyp bei Aufrufer lProtokollTyp direkt 'auf der Collection übergeben
    'Sobald GPF behoben ist - kann der Aufrufer den Zugriff über oParent wieder nutzen
    Public ReadOnly Property lProtokollTyp() As belteBex.MDE_PROTOKOLL_TYPEN Implements belteBex.MdeProtokollItem.lProtokollTyp
        Get
            ' Read-only on the COM side, and read straight from the inner item without going
            ' through oParent.
            Return _realObject.lProtokollTyp
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' No Implements clause, and ClassInterfaceType.None is set, so this and bSave are reachable
    ''' only from .NET code, not from COM clients.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Return _realObject.Initialize(CType(man, Ol.Interop90.Mandant).GetRealObject)
    End Function

    Public Function bSave() As Boolean
        Return _realObject.Save()
    End Function
#End Region

#Region "Eigene Properties"

    ''' <summary>
    ''' Numeric and date setters in this class store the value unchanged. Only the string setters
    ''' call HandleString first.
    ''' </summary>
    Public Property cBetrag1() As Decimal Implements belteBex.MdeProtokollItem.cBetrag1
        Get
            Return _realObject.Betrag1
        End Get
        Set(ByVal value As Decimal)
            _realObject.Betrag1 = value
        End Set
    End Property

    Public Property cBetrag2() As Decimal Implements belteBex.MdeProtokollItem.cBetrag2
        Get
            Return _realObject.Betrag2
        End Get
        Set(ByVal value As Decimal)
            _realObject.Betrag2 = value
        End Set
    End Property

    Public Property dtBelegdatum() As Date Implements belteBex.MdeProtokollItem.dtBelegdatum
        Get
            Return _realObject.Belegdatum
        End Get
        Set(ByVal value As Date)
            _realObject.Belegdatum = value
        End Set
    End Property

    Public Property lAnzahl1() As Integer Implements belteBex.MdeProtokollItem.lAnzahl1
        Get
            Return _realObject.Anzahl1
        End Get
        Set(ByVal value As Integer)
            _realObject.Anzahl1 = value
        End Set
    End Property

    Public Property lAnzahl2() As Integer Implements belteBex.MdeProtokollItem.lAnzahl2
        Get
            Return _realObject.Anzahl2
        End Get
        Set(ByVal value As Integer)
            _realObject.Anzahl2 = value
        End Set
    End Property

    Public Property lBelegID() As Integer Implements belteBex.MdeProtokollItem.lBelegID
        Get
            Return _realObject.BelegID
        End Get
        Set(ByVal value As Integer)
            _realObject.BelegID = value
        End Set
    End Property

    Public Property lID() As Integer Implements belteBex.MdeProtokollItem.lID
        Get
            Return _realObject.ID
        End Get
        Set(ByVal value As Integer)
            _realObject.ID = value
        End Set
    End Property

    Public Property lJobID() As Integer Implements belteBex.MdeProtokollItem.lJobID
        Get
            Return _realObject.JobID
        End Get
        Set(ByVal value As Integer)
            _realObject.JobID = value
        End Set
    End Property

    ''' <summary>
    ''' COM sees this ID as a String, while the inner item holds a Long. For example, setting "
    ''' 0042" stores 42, and reading it back yields "42".
    ''' </summary>
    Public Property sMdeBelegID() As String Implements belteBex.MdeProtokollItem.sMDEBelegID
        Get
            ' Long.ToString formats with the current culture, with no group separators, so 12345
            ' reads as "12345".
            Return _realObject.MdeBelegID.ToString
        End Get
        Set(ByVal value As String)
            Dim longMdeBelegID As Long
            ' A value that does not parse throws ArgumentException, and the stored ID is left as
            ' it was.
            If Long.TryParse(value, longMdeBelegID) = False Then
                Throw New ArgumentException("value")
            End If
            _realObject.MdeBelegID = longMdeBelegID
        End Set
    End Property

    Public Property lMdeSessionID() As Integer Implements belteBex.MdeProtokollItem.lMdeSessionID
        Get
            Return _realObject.MdeSessionId
        End Get
        Set(ByVal value As Integer)
            _realObject.MdeSessionId = value
        End Set
    End Property

    Public Property nBelegjahr() As Short Implements belteBex.MdeProtokollItem.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(ByVal value As Short)
            _realObject.Belegjahr = value
        End Set
    End Property

    Public Property sBelegart() As String Implements belteBex.MdeProtokollItem.sBelegart
        Get
            Return _realObject.Belegart
        End Get
        Set(ByVal value As String)
            ' Each string setter from here on passes the value through HandleString before storing
            ' it. The getters return the inner value as stored.
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Belegart = value
        End Set
    End Property

    Public Property sBelegkennzeichen() As String Implements belteBex.MdeProtokollItem.sBelegkennzeichen
        Get
            Return _realObject.Belegkennzeichen
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Belegkennzeichen = value
        End Set
    End Property

    Public Property sBelegnummer() As String Implements belteBex.MdeProtokollItem.sBelegnummer
        Get
            Return _realObject.Belegnummer
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Belegnummer = value
        End Set
    End Property

    Public Property sEmpfaenger() As String Implements belteBex.MdeProtokollItem.sEmpfaenger
        Get
            Return _realObject.Empfaenger
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Empfaenger = value
        End Set
    End Property

    Public Property sFehlerText() As String Implements belteBex.MdeProtokollItem.sFehlerText
        Get
            Return _realObject.FehlerText
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.FehlerText = value
        End Set
    End Property

    Public Property sMatchcode() As String Implements belteBex.MdeProtokollItem.sMatchcode
        Get
            Return _realObject.Matchcode
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Matchcode = value
        End Set
    End Property

    Public Property sMdeBelegart() As String Implements belteBex.MdeProtokollItem.sMdeBelegart
        Get
            Return _realObject.MdeBelegArt
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MdeBelegArt = value
        End Set
    End Property

    Public Property sMdeBelegKennzeichen() As String Implements belteBex.MdeProtokollItem.sMdeBelegKennzeichen
        Get
            Return _realObject.MdeBelegKennzeichen
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MdeBelegKennzeichen = value
        End Set
    End Property

    Public Property sMdeMachineID() As String Implements belteBex.MdeProtokollItem.sMdeMachineID
        Get
            Return _realObject.MdeMachineID
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MdeMachineID = value
        End Set
    End Property

    Public Property sWkz() As String Implements belteBex.MdeProtokollItem.sWkz
        Get
            Return _realObject.Wkz
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Wkz = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' COM identity of the feedback wrapper, exposed only through its interfaces, with _MdeRueckMeldung
''' as the default.
''' </summary>
<ProgId("belteBex.MdeRueckMeldung"), _
Guid("92F519EB-F14B-4A79-9BBB-25ACBD5BD8B4"), _
ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(belteBex._MdeRueckMeldung))> _
Public Class MdeRueckMeldung
    Implements belteBex.MdeRueckMeldung

#Region "private Variablen"
    ''' <summary>
    ''' The only store of feedback data. Most members below read or write it directly.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeRueckMeldung
#End Region

#Region "Konstruktor"
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeRueckMeldung
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeRueckMeldung)
        _realObject = realObject
    End Sub
#End Region

#Region "Reflections"
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeRueckMeldung
        Return _realObject
    End Function
#End Region

#Region "Methods"
    ''' <summary>
    ''' Uses the same cast-and-unwrap of the Mandant as the protocol wrapper, so a non-Interop90
    ''' Mandant or Nothing fails in the same way.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdeRueckMeldung.bInitialize
        Return _realObject.Initialize(CType(man, Ol.Interop90.Mandant).GetRealObject)
    End Function
#End Region


#Region "Properties"

    ''' <summary>
    ''' Read-only here: COM callers cannot set the machine ID except by way of bLoad.
    ''' </summary>
    Public ReadOnly Property sMachineID() As String Implements belteBex.MdeRueckMeldung.sMachineID
        Get
            Return _realObject.MachineID
        End Get
    End Property

    ''' <summary>Ist die Id der PPS-Pos, aus dessen <see cref="Ol.Wawi.Pps.BelegEngine.Interop.PpsRueckmeldungen01.BelPos.Id">BelPos</see> der MDE-Lesesatz erzeugt wurde.</summary>
    ReadOnly Property lReferenzBelPosId() As Integer Implements belteBex.MdeRueckMeldung.lReferenzBelPosId
        Get
            Return _realObject.ReferenzBelPosId
        End Get
    End Property

    ''' <summary>Ist die Id der PPS-Rueckmeldung, aus dessen <see cref="Ol.Wawi.Pps.BelegEngine.Interop.PpsRueckmeldungen01.BelPos.BelKopfId">BelKopfId</see> der MDE-Lesesatz erzeugt wurde.</summary>
    ReadOnly Property lReferenzBelId() As Integer Implements belteBex.MdeRueckMeldung.lReferenzBelId
        Get
            Return _realObject.ReferenzBelId
        End Get
    End Property

    ReadOnly Property lMdeRueckMeldungID() As Integer Implements belteBex.MdeRueckMeldung.lMdeRueckMeldungID
        Get
            Return _realObject.MdeRueckMeldungID
        End Get
    End Property

    ReadOnly Property lFARueckmeldungID() As Integer Implements belteBex.MdeRueckMeldung.lFARueckmeldungID
        Get
            Return _realObject.FARueckmeldungID
        End Get
    End Property

    ''' <summary>
    ''' In this class, string setters hand values to the inner object as given, without
    ''' HandleString.
    ''' </summary>
    Property sArbeitsplatzNummer() As String Implements belteBex.MdeRueckMeldung.sArbeitsplatzNummer
        Get
            Return _realObject.ArbeitsplatzNummer
        End Get
        Set(ByVal value As String)
            _realObject.ArbeitsplatzNummer = value
        End Set
    End Property

    Property sRowGuid() As String Implements belteBex.MdeRueckMeldung.sRowGuid
        Get
            Return _realObject.RowGuid
        End Get
        Set(ByVal value As String)
            _realObject.RowGuid = value
        End Set
    End Property

    ReadOnly Property sRueckmeldungNummer() As String Implements belteBex.MdeRueckMeldung.sRueckmeldungNummer
        Get
            Return _realObject.RueckmeldungNummer
        End Get
    End Property

    ReadOnly Property nStatus() As Short Implements belteBex.MdeRueckMeldung.nStatus
        Get
            Return _realObject.Status
        End Get
    End Property

    ReadOnly Property sStatusbearbeiter() As String Implements belteBex.MdeRueckMeldung.sStatusbearbeiter
        Get
            Return _realObject.Statusbearbeiter
        End Get
    End Property

    ReadOnly Property dtStatusdatum() As Date Implements belteBex.MdeRueckMeldung.dtStatusdatum
        Get
            Return _realObject.Statusdatum
        End Get
    End Property

    ReadOnly Property sMdeErfasserStart() As String Implements belteBex.MdeRueckMeldung.sMdeErfasserStart
        Get
            Return _realObject.MdeErfasserStart
        End Get
    End Property

    ReadOnly Property sMdeErfasserEnde() As String Implements belteBex.MdeRueckMeldung.sMdeErfasserEnde
        Get
            Return _realObject.MdeErfasserEnde
        End Get
    End Property

    ReadOnly Property sMdeFehler() As String Implements belteBex.MdeRueckMeldung.sMdeFehler
        Get
            Return _realObject.MdeFehler
        End Get
    End Property

    ReadOnly Property sMdeWarnungen() As String Implements belteBex.MdeRueckMeldung.sMdeWarnungen
        Get
            Return _realObject.MdeWarnungen
        End Get
    End Property

    ''' <summary>
    ''' Each read wraps the inner Errors in a new Interop90 ErrorCollection, or returns Nothing when
    ''' the inner record has none.
    ''' </summary>
    ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeRueckMeldung.oErrors
        Get
            If _realObject.Errors Is Nothing Then
                Return Nothing
            Else
                Return New Ol.Interop90.ErrorCollection(_realObject.Errors)
            End If
        End Get
    End Property

    ReadOnly Property lAenderungsNr() As Integer Implements belteBex.MdeRueckMeldung.lAenderungsNr
        Get
            Return _realObject.AenderungsNummer
        End Get
    End Property

    Public Property nTyp() As Short Implements belteBex.MdeRueckMeldung.nTyp
        Get
            Return _realObject.Typ
        End Get
        Set(ByVal value As Short)
            _realObject.Typ = value
        End Set
    End Property

    Public ReadOnly Property sTyp() As String Implements belteBex.MdeRueckMeldung.sTyp
        Get
            Return _realObject.TypString
        End Get
    End Property

    ''' <summary>
    ''' COM sees an Integer while the inner value is a Short. The getter widens without loss. The
    ''' setter's CType throws OverflowException outside -32768 to 32767, so 5 is stored but 40000
    ''' fails.
    ''' </summary>
    Property PosType() As Integer Implements belteBex.MdeRueckMeldung.PosType
        Get
            Return CType(_realObject.PosType, Integer)
        End Get
        Set(value As Integer)
            _realObject.PosType = CType(value, Short)
        End Set
    End Property

    Public Property bIstRuesten() As Boolean Implements belteBex.MdeRueckMeldung.bIstRuesten
        Get
            Return _realObject.IstRuesten
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstRuesten = value
        End Set
    End Property

    Public Property sMitarbeiternummer() As String Implements belteBex.MdeRueckMeldung.sMitarbeiternummer
        Get
            Return _realObject.Mitarbeiternummer
        End Get
        Set(ByVal value As String)
            _realObject.Mitarbeiternummer = value
        End Set
    End Property

    Public Property dtDatumZeitStart() As Date Implements belteBex.MdeRueckMeldung.dtDatumZeitStart
        Get
            Return _realObject.DatumZeitStart
        End Get
        Set(ByVal value As Date)
            _realObject.DatumZeitStart = value
        End Set
    End Property

    Public Property dtDatumZeitEnde() As Date Implements belteBex.MdeRueckMeldung.dtDatumZeitEnde
        Get
            Return _realObject.DatumZeitEnde
        End Get
        Set(ByVal value As Date)
            _realObject.DatumZeitEnde = value
        End Set
    End Property

    Property dtPauseBeginn() As Date Implements belteBex.MdeRueckMeldung.dtPauseBeginn
        Get
            Return _realObject.PauseBeginn
        End Get
        Set(ByVal value As Date)
            _realObject.PauseBeginn = value
        End Set
    End Property

    Property dtPauseEnde() As Date Implements belteBex.MdeRueckMeldung.dtPauseEnde
        Get
            Return _realObject.PauseEnde
        End Get
        Set(ByVal value As Date)
            _realObject.PauseEnde = value
        End Set
    End Property

    Public Property cMenge() As Decimal Implements belteBex.MdeRueckMeldung.cMenge
        Get
            Return _realObject.Menge
        End Get
        Set(ByVal value As Decimal)
            _realObject.Menge = value
        End Set
    End Property

    Public Property cMengeGut() As Decimal Implements belteBex.MdeRueckMeldung.cMengeGut
        Get
            Return _realObject.MengeGut
        End Get
        Set(ByVal value As Decimal)
            _realObject.MengeGut = value
        End Set
    End Property

    Public Property bIstEnde() As Boolean Implements belteBex.MdeRueckMeldung.bIstEnde
        Get
            Return _realObject.IstEnde
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstEnde = value
        End Set
    End Property

    Public Property sStillstandnummer() As String Implements belteBex.MdeRueckMeldung.sStillstandnummer
        Get
            Return _realObject.Stillstandnummer
        End Get
        Set(ByVal value As String)
            _realObject.Stillstandnummer = value
        End Set
    End Property

    ''' <summary>Enthält Informationen über aufgetretene Fehler.</summary>
    Public ReadOnly Property istFehler() As Boolean Implements belteBex.MdeRueckMeldung.istFehler
        Get
            Return _realObject.istFehler
        End Get
    End Property

    ''' <summary>Enthält Informationen über aufgetretene Warnungen.</summary>
    Public ReadOnly Property istWarnung() As Boolean Implements belteBex.MdeRueckMeldung.istWarnung
        Get
            Return _realObject.istWarnung
        End Get
    End Property

    ''' <summary>Enthält Informationen über aufgetretene Warnungen.</summary>
    Public ReadOnly Property sWarnungen(Optional ByVal del As String = vbCrLf) As String Implements belteBex.MdeRueckMeldung.sWarnungen
        Get
            Return _realObject.Warnungen(del)
        End Get
    End Property

    ''' <summary>Enthält Informationen über aufgetretene Fehler.</summary>
    Public ReadOnly Property sFehler(Optional ByVal del As String = vbCrLf) As String Implements belteBex.MdeRueckMeldung.sFehler
        Get
            Return _realObject.Fehler(del)
        End Get
    End Property

    ''' <summary>Speichert die Änderungen.</summary>
    ''' <returns>TRUE, wenn der Erfolg.</returns>
    ''' <history>
    ''' 30.04.2007 
    ''' </history>
    Public Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE) As Boolean Implements belteBex.MdeRueckMeldung.bSave
        ' The save mode enum is passed through unchanged, and the inner Save decides what it
        ' means.
        Return _realObject.Save(lSaveMode)
    End Function

    ''' <summary>Lädt eine WaWi-Rückmeldung</summary>
    ''' <param name="machineID"><see cref="Ol.Wawi.MDE.MdeRueckMeldung.MachineID">MachineID</see></param>
    Public Function bLoad(ByVal machineID As String, ByVal mdeRueckMeldungID As Integer, ByVal referenzBelId As Integer, ByVal referenzBelPosId As Integer, ByVal lMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdeRueckMeldung.bLoad
        ' Only machineID goes through HandleString. The IDs, mode and change number reach the
        ' inner Load unchanged, and its Boolean is returned.
        Sagede.Core.Tools.COMInteropHelper.HandleString(machineID)
        Return _realObject.Load(machineID, mdeRueckMeldungID, referenzBelId, referenzBelPosId, lMode, aenderungsNummer)
    End Function

    Public Sub Clear() Implements belteBex.MdeRueckMeldung.Clear
        _realObject.Clear()
    End Sub

    Public Sub ClearFehler() Implements belteBex.MdeRueckMeldung.ClearFehler
        _realObject.ClearFehler()
    End Sub

    Public Function bDelete() As Boolean Implements belteBex.MdeRueckMeldung.bDelete
        Return _realObject.Delete()
    End Function

    Public Sub CopyValues(ByVal source As belteBex.MdeRueckMeldung, ByVal onlyInfos As Boolean) Implements belteBex.MdeRueckMeldung.CopyValues
        ' The source must be this wrapper class so its inner object can be reached. Any other
        ' implementation throws InvalidCastException, and Nothing throws NullReferenceException.
        _realObject.CopyValues(CType(source, MdeRueckMeldung).GetRealObject, onlyInfos)
    End Sub

    Public Function bEqual(ByVal posRM As belteBex.MdeRueckMeldung) As Boolean Implements belteBex.MdeRueckMeldung.bEqual
        ' Comparison happens between the inner objects, after the same cast as CopyValues, so the
        ' same failure cases apply.
        Return _realObject.Equal(CType(posRM, MdeRueckMeldung).GetRealObject)
    End Function

    Public Function bSave2PPSRueckmeldung(ByVal addIn As Object, ByVal silentValidation As Boolean, ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeRueckMeldung.bSave2PPSRueckmeldung
        Dim errorsReal As Ol.Shared.ApplicationStateInfo
        ' With no collection from the caller, a fresh ApplicationStateInfo is created, so the
        ' inner save always receives an object. Anything recorded in it is not returned to the
        ' caller.
        If errors Is Nothing Then
            errorsReal = New Ol.Shared.ApplicationStateInfo
        Else
            ' A supplied collection must be the Interop90 ErrorCollection class. Its inner
            ' ApplicationStateInfo is what the inner save receives.
            errorsReal = CType(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
        End If
        ' addIn is passed as an untyped Object, and silentValidation is passed as given.
        Return _realObject.Save2PPSRueckmeldung(addIn, silentValidation, errorsReal)
    End Function

    Public Sub ProtokollAddRecord(ByVal protokollJobId As Integer) Implements belteBex.MdeRueckMeldung.ProtokollAddRecord
        ' The job ID is forwarded unchecked. Nothing here ties it to the lJobID of any
        ' MdeProtokoll wrapper.
        _realObject.ProtokollAddRecord(protokollJobId)
    End Sub

#End Region


End Class
