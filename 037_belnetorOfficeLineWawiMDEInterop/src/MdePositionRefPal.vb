' Wraps a belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal so that COM clients can use a pallet
' reference below an MDE position reference. Every property and method forwards to that one inner
' object, and setters write straight through, so the wrapper keeps no state besides the reference.
' Arguments that are other COM objects (a Mandant, a parent MdePositionReferenz, a copy source, a
' user property collection) are cast back to the concrete interop classes, and their real objects
' are passed on. Errors and warnings collected by the inner object are read through istFehler,
' istWarnung, sFehler, sWarnungen and oErrors.
Imports belnetor.OfficeLine.Wawi.MDE
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Wawi.Basic.Interop90
Imports Sagede.OfficeLine.Wawi.LagerEngine.Interop90

''' <summary>
''' These attributes register the class for COM under a fixed ProgId and Guid, with
''' _MdePositionRefPal as its default interface. ClassInterfaceType.None stops an automatic class
''' interface from being generated, so clients see only the declared interface. Changing the ProgId
''' or Guid breaks clients that are bound to them.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdePositionRefPal"),
System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdePositionRefPal)),
System.Runtime.InteropServices.Guid("f6222f6f-e9aa-43b4-b482-22b63d972534"),
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MdePositionRefPal
    Implements belteBex.MdePositionRefPal

#Region "Members"
    ''' <summary>
    ''' The inner pallet reference that every member reads or writes. GetRealObject hands it out so
    ''' that other interop classes can unwrap this wrapper. No member of this class reassigns it
    ''' after construction.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal

#End Region

#Region "Constructor"

    ''' <summary>
    ''' The parameterless constructor lets COM clients create the object through its ProgId, and it
    ''' starts with a new, empty inner object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'Instanzieren Sie hier das Realobjekt
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal
    End Sub

    ''' <summary>
    ''' Wraps an existing inner object, as MdePositionReferenz.addMdePositionPalette does with the
    ''' child it gets back, so that changes made through this wrapper act on that same child.
    ''' Passing Nothing leaves the field empty, and every later member call then throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal)
        MyBase.New()
        'Wird dieser Konstruktor aufgerufen, liegt das Realobjekt bereits 
        'instanziert vor!
        _realObject = realObject
    End Sub

#End Region

#Region "MustOverrides"

    ''' <summary>
    ''' Used by CopyValues, bEqual and the other interop classes to get from a COM-side argument
    ''' back to the inner object.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal Implements belteBex.MdePositionRefPal.GetRealObject
        'RealObjekt zurückgeben
        Return Me._realObject
    End Function

    ''' <summary>
    ''' Liefert eine Refernz zur uebergeordneten Referenz-Position zurueck.
    ''' </summary>
    Public ReadOnly Property oParent() As belteBex.MdePositionReferenz Implements belteBex.MdePositionRefPal.oParent
        Get
            ' Returns Nothing when no parent is set. Otherwise it builds a new MdePositionReferenz
            ' wrapper on every read, so two reads give two distinct COM objects around the same
            ' parent.
            If Me._realObject.Parent Is Nothing Then
                Return Nothing
            Else
                Return New MdePositionReferenz(Me._realObject.Parent)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID der Worker Machine zurueck.
    ''' </summary>
    Public ReadOnly Property sMachineID() As String Implements belteBex.MdePositionRefPal.sMachineID
        Get
            Return Me._realObject.MachineID
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID einer Sitzung auf einer Worker Machine zurueck.
    ''' </summary>
    Public ReadOnly Property lSessionID() As Integer Implements belteBex.MdePositionRefPal.lSessionID
        Get
            Return Me._realObject.sessionId
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID des Zughoerigen Beleges zurueck.
    ''' </summary>
    Public ReadOnly Property sMdeBelID() As String Implements belteBex.MdePositionRefPal.sMdeBelID
        Get
            ' The document id is handed to COM as a string. bLoad takes it as a string and parses
            ' it back into a Long before calling the inner Load.
            Return Me._realObject.MdeBelID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID der zugehoerigen Position zurueck.
    ''' </summary>
    Public ReadOnly Property lMdeBelPosId() As Integer Implements belteBex.MdePositionRefPal.lMdeBelPosId
        Get
            Return Me._realObject.MdeBelPosId
        End Get
    End Property

    ''' <summary>
    ''' Liefert den eebnfalls eindeutigen Ueberschluessel der Position zurueck.
    ''' </summary>
    Public ReadOnly Property lMdeBelPosPalID() As Integer Implements belteBex.MdePositionRefPal.lMdeBelPosPalID
        Get
            ' Together with the machine, session, document and position ids, this is the fifth id
            ' that bLoad takes (mdeBelPosPalID) to load a pallet reference.
            Return Me._realObject.MdeBelPosPalID
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID der Belegposition auf die diese Position referenziert.
    ''' </summary>
    Public ReadOnly Property lReferenzBelPosId() As Integer Implements belteBex.MdePositionRefPal.lReferenzBelPosId
        Get
            Return Me._realObject.ReferenzBelPosId
        End Get
    End Property

    ''' <summary>
    ''' Liefert die eindeutige ID des Stücklistenbestandteils auf die diese Position referenziert.
    ''' </summary>
    Public ReadOnly Property lReferenzBelPosStId() As Integer Implements belteBex.MdePositionRefPal.lReferenzBelPosStId
        Get
            Return Me._realObject.ReferenzBelPosStId
        End Get
    End Property

    ''' <summary>
    ''' Liefert die fortlaufende Nummer der Änderungspaketes.
    ''' </summary>
    Public ReadOnly Property glAenderungsNr() As Integer Implements belteBex.MdePositionRefPal.glAenderungsNr
        Get
            Return Me._realObject.AenderungsNummer
        End Get
    End Property

    ''' <summary>
    ''' Die Versandeinheit welche gescannt wurde.
    ''' </summary>
    Public Property sVersandeinheit() As String Implements belteBex.MdePositionRefPal.sVersandeinheit
        Get
            Return Me._realObject.Versandeinheit
        End Get
        Set(ByVal Value As String)
            ' The value is written to the inner object as given; nothing is checked or trimmed
            ' here.
            Me._realObject.Versandeinheit = Value
        End Set
    End Property

    ''' <summary>
    ''' Shipping unit and document year are passed together when a pallet is created through
    ''' MdePositionReferenz.addMdePositionPalette, and they can be changed separately here.
    ''' </summary>
    Public Property nBelegjahr() As Short Implements belteBex.MdePositionRefPal.nBelegjahr
        Get
            Return Me._realObject.Belegjahr
        End Get
        Set(ByVal Value As Short)
            Me._realObject.Belegjahr = Value
        End Set
    End Property

    Public Property lStID() As Integer Implements belteBex.MdePositionRefPal.lStID
        Get
            Return Me._realObject.StID
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.StID = Value
        End Set
    End Property

    Public Property lReferenzStID() As Integer Implements belteBex.MdePositionRefPal.lReferenzStID
        Get
            Return Me._realObject.ReferenzStID
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.ReferenzStID = Value
        End Set
    End Property

    Public Property cMenge() As Decimal Implements belteBex.MdePositionRefPal.cMenge
        Get
            Return Me._realObject.Menge
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.Menge = Value
        End Set
    End Property

    Public Property cMengeBasis() As Decimal Implements belteBex.MdePositionRefPal.cMengeBasis
        Get
            Return Me._realObject.MengeBasis
        End Get
        Set(ByVal Value As Decimal)
            ' Menge and MengeBasis are stored independently; this wrapper keeps no relation
            ' between the two quantities.
            Me._realObject.MengeBasis = Value
        End Set
    End Property


    ''' <summary>
    ''' This pair (GescanntMitVersandeinheit and GescanntMitBelegJahr) mirrors sVersandeinheit and
    ''' nBelegjahr and is forwarded the same way, with no link between the two pairs in this class.
    ''' </summary>
    Public Property sGescanntMitVersandeinheit() As String Implements belteBex.MdePositionRefPal.sGescanntMitVersandeinheit
        Get
            Return Me._realObject.GescanntMitVersandeinheit
        End Get
        Set(ByVal Value As String)
            Me._realObject.GescanntMitVersandeinheit = Value
        End Set
    End Property

    Public Property nGescanntMitBelegJahr() As Short Implements belteBex.MdePositionRefPal.nGescanntMitBelegJahr
        Get
            Return Me._realObject.GescanntMitBelegJahr
        End Get
        Set(ByVal Value As Short)
            Me._realObject.GescanntMitBelegJahr = Value
        End Set
    End Property


    Public Property sRowGuid() As String Implements belteBex.MdePositionRefPal.sRowGuid
        Get
            Return Me._realObject.RowGuid
        End Get
        Set(ByVal Value As String)
            Me._realObject.RowGuid = Value
        End Set
    End Property

    ''' <summary>
    ''' Definiert die eine Collection von Fehlern welche bei einer Operation dem Anwender gemeldet werden.
    ''' </summary>
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdePositionRefPal.oErrors
        Get
            ' Returns Nothing when the inner object has no error container. Otherwise the
            ' container must be an ApplicationStateInfo, or DirectCast throws an
            ' InvalidCastException, and a new ErrorCollection wrapper is built on each read.
            If Me._realObject.Errors Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(DirectCast(Me._realObject.Errors, Sagede.OfficeLine.Shared.ApplicationStateInfo))
            End If
        End Get
    End Property
    Public ReadOnly Property istFehler() As Boolean Implements belteBex.MdePositionRefPal.istFehler
        Get
            Return Me._realObject.istFehler
        End Get
    End Property
    Public ReadOnly Property istWarnung() As Boolean Implements belteBex.MdePositionRefPal.istWarnung
        Get
            Return Me._realObject.istWarnung
        End Get
    End Property
    ''' <summary>
    ''' The separator is passed to the inner object unchanged. If the caller omits it, vbNewLine
    ''' (carriage return plus line feed) is used. sFehler handles its separator the same way.
    ''' </summary>
    Public ReadOnly Property sWarnungen(Optional ByVal del As String = vbNewLine) As String Implements belteBex.MdePositionRefPal.sWarnungen
        Get
            Return Me._realObject.Warnungen(del)
        End Get
    End Property
    Public ReadOnly Property sFehler(Optional ByVal del As String = vbNewLine) As String Implements belteBex.MdePositionRefPal.sFehler
        Get
            Return Me._realObject.Fehler(del)
        End Get
    End Property

    ''' <summary>
    ''' man must be the Sagede.OfficeLine.Interop90.Mandant class, because any other implementation
    ''' of the COM interface fails the DirectCast. A Nothing argument passes the cast but then
    ''' throws on GetRealObject.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdePositionRefPal.bInitialize
        Return Me._realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    Public Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionRefPal.bSave
        ' Forwards the save mode and change number, and returns whatever the inner Save reports.
        Return Me._realObject.Save(lSaveMode, aenderungsNummer)
    End Function

    ''' <summary>
    ''' Loads a pallet reference by machine, session, document, position and pallet id plus the
    ''' referenced document and parts-list position ids.
    ''' </summary>
    Public Function bLoad(ByVal machId As String, _
                          ByVal sessionID As Integer, _
                          ByVal belegID As String, _
                          ByVal belPosID As Integer, _
                          ByVal mdeBelPosPalID As Integer, _
                          ByVal referenzBelPosId As Integer, _
                          ByVal referenzBelPosStId As Integer, _
                          ByVal lSaveMode As belteBex.MDE_SAVE_MODE, _
                          ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionRefPal.bLoad
        ' machId and belegID are passed through COMInteropHelper.HandleString first, so TryParse
        ' and the inner Load see the handled values.
        Sagede.Core.Tools.COMInteropHelper.HandleString(machId)
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegID)
        Dim belegIDAsLong As Long
        ' For example, "12345" becomes 12345. An empty string, "12a" or a number beyond the Long
        ' range makes TryParse fail, and an ArgumentException is thrown before the inner Load is
        ' called.
        If Long.TryParse(belegID, belegIDAsLong) = False Then
            Throw New ArgumentException("belegID")
        End If
        Return Me._realObject.Load(machId, sessionID, belegIDAsLong, belPosID, mdeBelPosPalID, referenzBelPosId, referenzBelPosStId, lSaveMode, aenderungsNummer)
    End Function

    Public Sub Clear() Implements belteBex.MdePositionRefPal.Clear
        Me._realObject.Clear()
    End Sub
    Public Sub ClearFehler() Implements belteBex.MdePositionRefPal.ClearFehler
        Me._realObject.ClearFehler()
    End Sub

    Public Function bDelete() As Boolean Implements belteBex.MdePositionRefPal.bDelete
        Return Me._realObject.Delete()
    End Function

    Public Sub CopyValues(ByVal source As belteBex.MdePositionRefPal, ByVal onlyInfos As Boolean) Implements belteBex.MdePositionRefPal.CopyValues
        ' The middle argument is fixed to True, so COM callers choose only onlyInfos here.
        ' MdePositionReferenz.CopyValues, by contrast, exposes that choice as deepCopy. source
        ' must be this interop class or the DirectCast fails.
        Me._realObject.CopyValues(DirectCast(source, MdePositionRefPal).GetRealObject, True, onlyInfos)
    End Sub

    Public Function bEqual(ByVal posRefCh As belteBex.MdePositionRefPal) As Boolean Implements belteBex.MdePositionRefPal.bEqual
        ' Although the parameter is named posRefCh, it takes a pallet reference. The comparison is
        ' done by the inner Equal on both real objects, not by comparing the wrappers.
        Return Me._realObject.Equal(DirectCast(posRefCh, MdePositionRefPal).GetRealObject)
    End Function

    ''' <summary>
    ''' Uebermittelt eine Rueckmeldung zu einer Palette.
    ''' </summary>
    ''' <param name="gescanntDatum">Datum des Scan</param>
    ''' <param name="transportEinheit">Bezeichnung der Transportherhheit</param>
    Public Sub RueckmeldungGescannt(ByVal gescanntDatum As Date, ByVal transportEinheit As String, ByVal lagerplatzIDNew As Integer) Implements belteBex.MdePositionRefPal.RueckmeldungGescannt
        ' Only the transport unit string is passed through HandleString; the scan date and the new
        ' storage place id are forwarded as given.
        Sagede.Core.Tools.COMInteropHelper.HandleString(transportEinheit)
        Me._realObject.RueckmeldungGescannt(gescanntDatum, transportEinheit, lagerplatzIDNew)
    End Sub

    Public Sub SetParent(ByVal parent As belteBex.MdePositionReferenz) Implements belteBex.MdePositionRefPal.SetParent
        ' parent must be the MdePositionReferenz interop class so that its real object can be
        ' attached to the inner pallet reference.
        Me._realObject.SetParent(DirectCast(parent, MdePositionReferenz).GetRealObject)
    End Sub

    Public Sub Dispose() Implements belteBex.MdePositionRefPal.Dispose
        ' After Dispose the field still holds the disposed inner object, and any later call goes
        ' to it.
        Me._realObject.Dispose()
    End Sub

    Public Property UserDefinedProperty(ByVal sName As String) As Object Implements belteBex.MdePositionRefPal.UserDefinedProperty
        Get
            ' The name goes to the inner indexer as given, and the stored value is returned as a
            ' plain Object.
            Return Me._realObject.UserDefinedProperty(sName)
        End Get
        Set(ByVal value As Object)
            ' In the setter, the name is passed through HandleString before the value is written
            ' under it.
            Sagede.Core.Tools.COMInteropHelper.HandleString(sName)
            Me._realObject.UserDefinedProperty(sName) = value
        End Set
    End Property

    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements belteBex.MdePositionRefPal.UserProperties
        Get
            ' Returns Nothing when the inner object has no user properties; otherwise each read
            ' builds a new UserPropertyCollection wrapper.
            If Me._realObject.UserProperties Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(Me._realObject.UserProperties)
        End Get
        Set(value As OLSysIInterop90.UserPropertyCollection)
            ' Setting Nothing clears the inner collection. Any other value must be the Sagede
            ' interop UserPropertyCollection, whose real object is then stored in the inner pallet
            ' reference.
            If value Is Nothing Then
                Me._realObject.UserProperties = Nothing
            Else
                Me._realObject.UserProperties = DirectCast(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

#End Region

End Class
