Imports belteBex


''' <summary>
''' COM-creatable wrapper around the engine's MdeBelegPosition. With ClassInterfaceType.None, COM
''' clients see only the members of the default interface _MdeBelegPosition. Every member forwards
''' to the wrapped engine object, so the wrapper keeps no data of its own.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdeBelegPosition"),
   System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
   System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBelegPosition)),
   System.Runtime.InteropServices.Guid("f598cfb0-8a2d-4db7-ad7f-961205062904")>
Public Class MdeBelegPosition
    Implements belteBex.MdeBelegPosition


    ''' <summary>
    ''' Every property reads and writes this object directly. Changes made through one wrapper are
    ''' therefore visible through any other wrapper around the same engine object.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition

    ''' <summary>
    ''' Used when COM creates the object by its ProgId; it starts with a new engine object.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition
    End Sub

    ''' <summary>
    ''' Keeps a reference to the given engine object instead of copying it, so edits through the
    ''' wrapper reach the object the caller holds.
    ''' </summary>
    Public Sub New(realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' The setters and methods below use this, after a DirectCast, to reach the engine object
    ''' behind a wrapper passed in from COM.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegPosition
        Return _realObject
    End Function

    ''' <summary>
    ''' Get MachineID
    ''' </summary>
    ''' <returns>Returns a string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property sMachineID() As String Implements belteBex.MdeBelegPosition.sMachineID
        Get
            Return _realObject.MachineID
        End Get
    End Property

    ''' <summary>
    ''' Get SessionID
    ''' </summary>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property lSessionID() As Integer Implements belteBex.MdeBelegPosition.lSessionID
        Get
            Return _realObject.SessionId
        End Get
    End Property

    ''' <summary>
    ''' Get lMdeBelID
    ''' </summary>
    ''' <returns>Returns a string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property sMdeBelID() As String Implements belteBex.MdeBelegPosition.sMdeBelID
        Get
            ' The ID is handed to COM as text. bLoad takes this same text and parses it back with
            ' Long.TryParse, so the value must stay parseable as a Long.
            Return _realObject.MdeBelID.ToString
        End Get
    End Property

    ''' <summary>
    ''' Get lMdeBelPosId
    ''' </summary>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property lMdeBelPosId() As Integer Implements belteBex.MdeBelegPosition.lMdeBelPosId
        Get
            Return _realObject.MdeBelPosId
        End Get
    End Property

    ''' <summary>
    ''' Get a copy of the Artikelnummer
    ''' </summary>
    ''' <returns>Returns a string</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property sArtikelnummer() As String Implements belteBex.MdeBelegPosition.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    ''' <summary>
    ''' Get or set a reference to the parent MdeBeleg. WARNING: Use the sNewLevel of the Engine when assigning a new Timestamp to avoid the MemoryStamp
    '''  to be processed as DATABASE source. Use SetParentMdeBeleg method instead.
    ''' </summary>
    ''' <value>Set references to the Parent MdeBeleg.</value>
    ''' <returns>Returns the reference to the Parent MdeBeleg.</returns>
    ''' <remarks></remarks>
    Public Property oParent() As belteBex.MdeBeleg Implements belteBex.MdeBelegPosition.oParent
        Get
            ' Each read builds a new MdeBeleg wrapper, so two reads give different COM objects for
            ' the same engine parent. A missing parent is returned as Nothing, not as an empty
            ' wrapper.
            If _realObject.Parent Is Nothing Then Return Nothing Else Return New MdeBeleg(_realObject.Parent)
        End Get
        Set(Value As belteBex.MdeBeleg)
            ' Nothing clears the link. Any other value must be this library's MdeBeleg wrapper,
            ' because DirectCast throws InvalidCastException for other implementations of the
            ' interface. This setter only assigns Parent and does not go through
            ' SetParentMdeBeleg, as SetParent does.
            If Value Is Nothing Then
                _realObject.Parent = Nothing
            Else
                _realObject.Parent = DirectCast(Value, MdeBeleg).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get a copy of the AenderungsNummer
    ''' </summary>
    ''' <returns>Returns a Integer</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property glAenderungsNr() As Integer Implements belteBex.MdeBelegPosition.glAenderungsNr
        Get
            Return _realObject.AenderungsNummer
        End Get
    End Property

    ''' <summary>
    ''' Get or set a copy of the Pos
    ''' </summary>
    ''' <value>Set a Integer for Pos</value>
    ''' <returns>Returns a Integer</returns>
    ''' <remarks></remarks>
    Public Property lPosIndex() As Integer Implements belteBex.MdeBelegPosition.lPosIndex
        Get
            Return _realObject.PosIndex
        End Get
        Set(Value As Integer)
            _realObject.PosIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the lAuspraegungID
    ''' </summary>
    ''' <value>Set a int for the lAuspraegungID</value>
    ''' <returns>Returns a int for the lAuspraegungID</returns>
    ''' <remarks></remarks>
    Public Property lAuspraegungID() As Integer Implements belteBex.MdeBelegPosition.lAuspraegungID
        Get
            Return _realObject.AuspraegungID
        End Get
        Set(Value As Integer)
            _realObject.AuspraegungID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the PositionsTyp
    ''' </summary>
    ''' <value>Set a int for the PositionsTyp</value>
    ''' <returns>Returns a int for the lPosTyp</returns>
    ''' <remarks></remarks>
    Public Property lPosType() As belteBex.aoMdePositionsTypen Implements belteBex.MdeBelegPosition.lPosType
        Get
            Return _realObject.lPosType
        End Get
        Set(Value As belteBex.aoMdePositionsTypen)
            _realObject.lPosType = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the EANNummer
    ''' </summary>
    ''' <value>Set a string for the EANNummer</value>
    ''' <returns>Returns a string for the EANNummer</returns>
    ''' <remarks></remarks>
    Public Property sEANNummer() As String Implements belteBex.MdeBelegPosition.sEANNummer
        Get
            Return _realObject.EANNummer
        End Get
        Set(Value As String)
            _realObject.EANNummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Bezeichnung1
    ''' </summary>
    ''' <value>Set a string for the Bezeichnung1</value>
    ''' <returns>Returns a string for the Bezeichnung1</returns>
    ''' <remarks></remarks>
    Public Property sBezeichnung1() As String Implements belteBex.MdeBelegPosition.sBezeichnung1
        Get
            Return _realObject.Bezeichnung1
        End Get
        Set(Value As String)
            _realObject.Bezeichnung1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Bezeichnung2
    ''' </summary>
    ''' <value>Set a string for the Bezeichnung2</value>
    ''' <returns>Returns a string for the Bezeichnung2</returns>
    ''' <remarks></remarks>
    Public Property sBezeichnung2() As String Implements belteBex.MdeBelegPosition.sBezeichnung2
        Get
            Return _realObject.Bezeichnung2
        End Get
        Set(Value As String)
            _realObject.Bezeichnung2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Menge
    ''' </summary>
    ''' <value>Set a decimal for Menge</value>
    ''' <returns>Returns a decimal</returns>
    ''' <remarks></remarks>
    Public Property cMenge() As Decimal Implements belteBex.MdeBelegPosition.cMenge
        Get
            Return _realObject.Menge
        End Get
        Set(Value As Decimal)
            _realObject.Menge = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the MengeBasis
    ''' </summary>
    ''' <value>Set a decimal for MengeBasis</value>
    ''' <returns>Returns a decimal</returns>
    ''' <remarks></remarks>
    Public Property cMengeBasis() As Decimal Implements belteBex.MdeBelegPosition.cMengeBasis
        Get
            Return _realObject.MengeBasis
        End Get
        Set(Value As Decimal)
            _realObject.MengeBasis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the MengeVerarbeitet
    ''' </summary>
    ''' <value>Set a decimal for MengeVerarbeitet</value>
    ''' <returns>Returns a decimal</returns>
    ''' <remarks></remarks>
    Public Property cMengeVerarbeitet() As Decimal Implements belteBex.MdeBelegPosition.cMengeVerarbeitet
        Get
            Return _realObject.MengeVerarbeitet
        End Get
        Set(Value As Decimal)
            _realObject.MengeVerarbeitet = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Mengeneinheit
    ''' </summary>
    ''' <value>Set a string for Mengeneinheit</value>
    ''' <returns>Returns a string</returns>
    ''' <remarks></remarks>
    Public Property sMengeneinheit() As String Implements belteBex.MdeBelegPosition.sMengeneinheit
        Get
            Return _realObject.Mengeneinheit
        End Get
        Set(Value As String)
            _realObject.Mengeneinheit = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the MengeArt: 1 = Basismenge; 0 = Geliefert
    ''' </summary>
    ''' <value>Set a int for MengeArt</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property nMengeArt() As Short Implements belteBex.MdeBelegPosition.nMengeArt
        Get
            Return _realObject.MengeArt
        End Get
        Set(Value As Short)
            _realObject.MengeArt = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the LagerplatzID
    ''' </summary>
    ''' <value>Set a int for LagerplatzID</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property lLagerplatzID() As Integer Implements belteBex.MdeBelegPosition.lLagerplatzID
        Get
            Return _realObject.LagerplatzID
        End Get
        Set(Value As Integer)
            _realObject.LagerplatzID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Einzelpreis
    ''' </summary>
    ''' <value>Set a decimal for Einzelpreis</value>
    ''' <returns>Returns a decimal</returns>
    ''' <remarks></remarks>
    Public Property cEinzelpreis() As Decimal Implements belteBex.MdeBelegPosition.cEinzelpreis
        Get
            Return _realObject.Einzelpreis
        End Get
        Set(Value As Decimal)
            _realObject.Einzelpreis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Rabatt in Prozent
    ''' </summary>
    ''' <value>Set a Decimal for Rabatt</value>
    ''' <returns>Returns a Decimal</returns>
    ''' <remarks></remarks>
    Public Property cRabatt() As Decimal Implements belteBex.MdeBelegPosition.cRabatt
        Get
            Return _realObject.Rabatt
        End Get
        Set(Value As Decimal)
            _realObject.Rabatt = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Rabattbetrag
    ''' </summary>
    ''' <value>Set a Decimal for Rabattbetrag</value>
    ''' <returns>Returns a Decimal</returns>
    ''' <remarks></remarks>
    Public Property cRabattbetrag() As Decimal Implements belteBex.MdeBelegPosition.cRabattbetrag
        Get
            Return _realObject.Rabattbetrag
        End Get
        Set(Value As Decimal)
            _realObject.Rabattbetrag = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Nachweispflicht: 0 = Keine Nachweispflicht, 1 = Nachweis erforderlich, 2 = Nachweis empfohlen
    ''' </summary>
    ''' <value>Set a int for Nachweispflicht</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property nNachweispflicht() As Short Implements belteBex.MdeBelegPosition.nNachweispflicht
        Get
            Return _realObject.Nachweispflicht
        End Get
        Set(Value As Short)
            _realObject.Nachweispflicht = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Chargenpflicht: 0 = Keine Chargenpflicht, 1 = Chargennummer erforderlich, 2 = Chargennummer empfohlen
    ''' </summary>
    ''' <value>Set a int for Chargenpflicht</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property nChargenpflicht() As Short Implements belteBex.MdeBelegPosition.nChargenpflicht
        Get
            Return _realObject.Chargenpflicht
        End Get
        Set(Value As Short)
            _realObject.Chargenpflicht = Value
        End Set
    End Property

    ''' <summary>
    ''' Get a reference to the child MdePosReferenzen
    ''' </summary>
    ''' <returns>Returns a reference to the child MdePosReferenzen</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property oMdePosReferenzen() As belteBex.MdePosReferenzen Implements belteBex.MdeBelegPosition.oMdePosReferenzen
        Get
            ' A new wrapper is built on each read, and Nothing from the engine is returned as
            ' Nothing.
            If _realObject.MdePosReferenzen Is Nothing Then Return Nothing Else Return New MdePosReferenzen(_realObject.MdePosReferenzen)
        End Get
    End Property

    ''' <summary>
    ''' Get or set a copy of the SollbelegBelPosId
    ''' </summary>
    ''' <value>Set a int for SollbelegBelPosId</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property lSollbelegBelPosId() As Integer Implements belteBex.MdeBelegPosition.lSollbelegBelPosId
        Get
            Return _realObject.SollbelegBelPosId
        End Get
        Set(Value As Integer)
            _realObject.SollbelegBelPosId = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Gesamtpreis
    ''' </summary>
    ''' <value>Set a decimal for Gesamtpreis</value>
    ''' <returns>Returns a decimal</returns>
    ''' <remarks></remarks>
    Public Property cGesamtpreis() As Decimal Implements belteBex.MdeBelegPosition.cGesamtpreis
        Get
            Return _realObject.Gesamtpreis
        End Get
        Set(Value As Decimal)
            _realObject.Gesamtpreis = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the HerkunftsLPKennung: 1=Kopfdaten aus Sollbeleg wurden übernommen
    ''' </summary>
    ''' <value>Set a int for HerkunftsLPKennung</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property lHerkunftsLPKennung() As Integer Implements belteBex.MdeBelegPosition.lHerkunftsLPKennung
        Get
            Return _realObject.HerkunftsLPKennung
        End Get
        Set(Value As Integer)
            _realObject.HerkunftsLPKennung = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the FarbeID
    ''' </summary>
    ''' <value>Set a int for FarbeID</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property lFarbeID() As Integer Implements belteBex.MdeBelegPosition.lFarbeID
        Get
            Return _realObject.FarbeID
        End Get
        Set(Value As Integer)
            _realObject.FarbeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the MengeFaktor
    ''' </summary>
    ''' <value>Set a decimal for MengeFaktor</value>
    ''' <returns>Returns a decimal</returns>
    ''' <remarks></remarks>
    Public Property cMengeFaktor() As Decimal Implements belteBex.MdeBelegPosition.cMengeFaktor
        Get
            Return _realObject.MengeFaktor
        End Get
        Set(Value As Decimal)
            _realObject.MengeFaktor = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the lMdeBelPosStID
    ''' </summary>
    ''' <value>Set a int for lMdeBelPosStID</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property lMdeBelPosStID() As Integer Implements belteBex.MdeBelegPosition.lMdeBelPosStID
        Get
            Return _realObject.MdeBelPosStID
        End Get
        Set(Value As Integer)
            _realObject.MdeBelPosStID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the lStuecklistenTyp
    ''' </summary>
    ''' <value>Set a int for lStuecklistenTyp</value>
    ''' <returns>Returns a int</returns>
    ''' <remarks></remarks>
    Public Property lStuecklistenTyp() As belteBex.MdeStuecklistenTypen Implements belteBex.MdeBelegPosition.lStuecklistenTyp
        Get
            Return _realObject.StuecklistenTyp
        End Get
        Set(Value As belteBex.MdeStuecklistenTypen)
            _realObject.StuecklistenTyp = Value
        End Set
    End Property

    ''' <summary>
    ''' Get a reference to the child MdePosStuecklisten
    ''' </summary>
    ''' <returns>Returns a reference to the child MdePosStuecklisten</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property oMdePosStuecklisten() As belteBex.MdePositionStuecklisten Implements belteBex.MdeBelegPosition.oMdePosStuecklisten
        Get
            ' Same pattern as oMdePosReferenzen: a new wrapper per read, and Nothing passes
            ' through.
            If _realObject.Stueckliste Is Nothing Then Return Nothing Else Return New MdePositionStuecklisten(_realObject.Stueckliste)
        End Get
    End Property

    ''' <summary>
    ''' Get or set a copy of the Memo
    ''' </summary>
    ''' <value>Set a string for Memo</value>
    ''' <returns>Returns a string</returns>
    ''' <remarks></remarks>
    Public Property sMemo() As String Implements belteBex.MdeBelegPosition.sMemo
        Get
            Return _realObject.Memo
        End Get
        Set(Value As String)
            _realObject.Memo = Value
        End Set
    End Property

    ''' <summary>
    ''' Get or set a copy of the Status
    ''' </summary>
    ''' <value>Set a Short for Status</value>
    ''' <returns>Returns a Short</returns>
    ''' <remarks></remarks>
    Public Property nStatus() As Short Implements belteBex.MdeBelegPosition.nStatus
        Get
            Return _realObject.Status
        End Get
        Set(Value As Short)
            _realObject.Status = Value
        End Set
    End Property


    ''' <summary>
    ''' Get or set a copy of the RowGuid
    ''' </summary>
    ''' <value>Set a string for RowGuid</value>
    ''' <returns>Returns a string</returns>
    ''' <remarks></remarks>
    Public Property sRowGuid() As String Implements belteBex.MdeBelegPosition.sRowGuid
        Get
            Return _realObject.RowGuid
        End Get
        Set(Value As String)
            _realObject.RowGuid = Value
        End Set
    End Property

    ''' <summary>
    ''' Get a reference to the Errors
    ''' </summary>
    ''' <returns>Returns a reference to the Errors</returns>
    ''' <remarks>High</remarks>
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBelegPosition.oErrors
        Get
            ' Same pattern: each read gives a new ErrorCollection wrapper around the engine's
            ' Errors, or Nothing.
            If _realObject.Errors Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the optional custom options.
    ''' </summary>
    ''' <value>
    ''' The custom options.
    ''' </value>
    Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements belteBex.MdeBelegPosition.UserProperties
        Get
            If _realObject.UserProperties Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
        Set(Value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing is passed through. Any other value must be the
            ' Sagede.OfficeLine.Interop90.UserPropertyCollection wrapper, since CType throws
            ' InvalidCastException for another implementation of the interface.
            If Value Is Nothing Then
                _realObject.UserProperties = Nothing
            Else
                _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    '''  Gets/sets an optional parameters.
    ''' </summary>
    ''' <param name="name">The name of the parameter.</param>
    Public Property UserDefinedProperty(name As String) As Object Implements belteBex.MdeBelegPosition.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(value As Object)
            ' The name goes through HandleString before it is passed to the engine. bInitArtikel
            ' and bLoad treat their string arguments from COM the same way.
            Call Sagede.Core.Tools.COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property


    ''' <summary>
    ''' Checks, if the object/one of its children have errors
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property istFehler As Boolean Implements belteBex.MdeBelegPosition.isFehler
        Get
            Return _realObject.istFehler
        End Get
    End Property

    ''' <summary>
    ''' Checks, if the object/one of its children have warnings
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property istWarnung As Boolean Implements belteBex.MdeBelegPosition.isWarnung
        Get
            Return _realObject.istWarnung
        End Get
    End Property


    ''' <summary>
    ''' Get a string containing warning messages about this object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property sWarnungen(Optional del As String = vbCrLf) As String Implements belteBex.MdeBelegPosition.sWarnungen
        Get
            ' del is passed to the engine unchanged. When a COM caller omits it, vbCrLf is used.
            Return _realObject.Warnungen(del)
        End Get
    End Property


    ''' <summary>
    ''' Get a string containing error messages about this object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property sFehler(Optional del As String = vbCrLf) As String Implements belteBex.MdeBelegPosition.sFehler
        Get
            ' Same default for del as in sWarnungen.
            Return _realObject.Fehler(del)
        End Get
    End Property

    ''' <summary>
    ''' Erase all error/warning messages
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearFehler(unterobjekte As Boolean) Implements belteBex.MdeBelegPosition.ClearFehler
        _realObject.ClearFehler(unterobjekte)
    End Sub

    ''' <summary>
    ''' Add a MdePositionReferenz
    ''' </summary>
    ''' <returns>Returns a MdePositionReferenz</returns>
    ''' <remarks></remarks>
    Public Function addMdePositionReferenz() As belteBex.MdePositionReferenz Implements belteBex.MdeBelegPosition.addMdePositionReferenz
        Dim retVal As belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz = _realObject.addMdePositionReferenz
        ' A Nothing result from the engine is returned as Nothing. Otherwise the new reference is
        ' wrapped for COM.
        If retVal Is Nothing Then Return Nothing Else Return New MdePositionReferenz(retVal)
    End Function

    ''' <summary>
    ''' Fügt eine Positionsstückliste zur übergebenen MdeBelegPosition hinzu,
    ''' sofern die übergebene Position Teil einer Stückliste ist und über eine
    ''' gültige Positionsreferenz verfügt.
    ''' </summary>
    ''' <param name="oMdePosSt">Muss einen positionsweisen Stücklistenkopf enthalten.</param>
    ''' <returns>false wenn die Positionenstückliste nicht hinzugefügt werden konnte.</returns>
    ''' <remarks></remarks>
    Public Function addMdePositionStuecklistenItem(oMdePosSt As belteBex.MdeBelegPosition) As Boolean Implements belteBex.MdeBelegPosition.addMdePositionStuecklistenItem
        ' oMdePosSt must be a MdeBelegPosition wrapper from this library. Another implementation
        ' of the interface makes DirectCast throw InvalidCastException, and Nothing leads to a
        ' NullReferenceException on GetRealObject.
        Return _realObject.addMdePositionStuecklistenItem(DirectCast(oMdePosSt, MdeBelegPosition).GetRealObject)
    End Function


    ''' <summary>
    ''' Initialise/Setzen des Handlingartikels
    ''' </summary>
    ''' <param name="artikel">Artikelnummer</param>
    ''' <param name="auspraegungID">Auspraegung-ID</param>
    ''' <param name="istArtikelnummer">optionale Parameter, legt fest, ob der Parameter Artikel auch tatsächlich eine Artikelnummer enthält.</param>
    ''' <returns>liefert False bei Fehler oder wenn der übergebene Artikel nicht als Handlling-Artikel gekennzeichnet ist.</returns>
    ''' <remarks></remarks>
    Public Function bInitArtikel(artikel As String, auspraegungID As Integer, istArtikelnummer As Boolean) As Boolean Implements belteBex.MdeBelegPosition.InitArtikel
        ' The article text goes through HandleString before InitArtikel receives it. The return
        ' value comes straight from the engine.
        Call Sagede.Core.Tools.COMInteropHelper.HandleString(artikel)
        Return _realObject.InitArtikel(artikel, auspraegungID, istArtikelnummer)
    End Function

    ''' <summary>
    ''' Save the Object
    ''' </summary>
    ''' <param name="lSaveMode">those flags give information as of whether to save the data only locally (cache) or
    ''' if the changes are just temporary and 
    ''' should be discarded when closing the application</param>
    ''' <param name="aenderungsNummer">typically contains the current Aenderungsnummer after successful save</param>
    ''' <returns>Returns a boolean False if the save was unsuccessful.</returns>
    ''' <remarks></remarks>
    Public Function bSave(lSaveMode As MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean Implements belteBex.MdeBelegPosition.Save
        Return _realObject.Save(lSaveMode, aenderungsNummer)
    End Function

    ''' <summary>
    ''' Save the Object
    ''' </summary>
    ''' <returns>Returns a boolean False if the save was unsuccessful.</returns>
    ''' <remarks></remarks>
    Public Function bSaveFehler(overwrite As Boolean) As Boolean Implements belteBex.MdeBelegPosition.SaveFehler
        Return _realObject.SaveFehler(overwrite)
    End Function
    ''' <summary>
    ''' Loads an MdeBelPos Object
    ''' </summary>
    ''' <param name="machId">the machine id for the device in question</param>
    ''' <param name="sessionID">the session ID</param>
    ''' <param name="belegID">ID of MdeBeleg</param>
    ''' <param name="belPosID">ID of the MdeBelegPosition</param>
    ''' <param name="lSaveMode">flags that give information as of whether to load the data locally or from DB</param>
    ''' <param name="aenderungsNummer">contains the current Aenderungsnummer</param>
    ''' <returns>Returns a boolean False if the loading was unsuccessful (i.e. data doesn´t exist)</returns>
    ''' <remarks></remarks>
    Public Function bLoad(machId As String, sessionID As Integer, belegID As String, belPosID As Integer,
                lSaveMode As MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean Implements belteBex.MdeBelegPosition.Load
        ' Both strings from COM are handled first, so the Long parse below works on the handled
        ' belegID.
        Call Sagede.Core.Tools.COMInteropHelper.HandleString(machId)
        Call Sagede.Core.Tools.COMInteropHelper.HandleString(belegID)
        Dim belegIDAsLong As Long
        ' belegID must be the text form of a Long, as sMdeBelID returns it. TryParse accepts
        ' surrounding blanks and a sign, so " 42 " loads ID 42. An empty string, "4a", or a value
        ' above 9223372036854775807 throws ArgumentException before the engine is called.
        If Not Long.TryParse(belegID, belegIDAsLong) Then
            Throw New System.ArgumentException("belegID")
        End If

        Return _realObject.Load(machId, sessionID, belegIDAsLong, belPosID, lSaveMode, aenderungsNummer)
    End Function

    ''' <summary>
    ''' Clear all values/references of an MdeBelegPosition object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear() Implements belteBex.MdeBelegPosition.Clear
        ' This acts on the shared engine object, so every wrapper around it sees the cleared
        ' values.
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Initialize an MdeBelegPosition with the OLSystem
    ''' </summary>
    ''' <param name="man">Pass the initialized OLSystem reference</param>
    ''' <returns>Returns a boolean false if the initialization was unsuccessful (i.e. insufficient access permissions to the DB)</returns>
    ''' <remarks></remarks>
    Public Function bInitialize(man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdeBelegPosition.Initialize
        ' man must be the Sagede.OfficeLine.Interop90.Mandant wrapper so that its engine object
        ' can be passed on. Another implementation of the interface throws InvalidCastException.
        Return _realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' deletes the MdeBelegPosition
    ''' </summary>
    ''' <param name="useOwnTrans">determines whether a transaction is started or not.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function bDelete(useOwnTrans As Boolean) As Boolean Implements belteBex.MdeBelegPosition.Delete
        Return _realObject.Delete(useOwnTrans)
    End Function

    ''' <summary>
    ''' Copies the values of one MdeBelegPosition to another
    ''' </summary>
    ''' <param name="source">MdeBelegPosition used as source</param>
    ''' <param name="deepCopy">determines whether or not to copy also child objects (deep copy)</param>
    ''' <param name="onlyInfos">determines whether we copy only the infos or all the values</param>
    ''' <remarks></remarks>
    Public Sub CopyValues(source As belteBex.MdeBelegPosition, deepCopy As Boolean, onlyInfos As Boolean) Implements belteBex.MdeBelegPosition.CopyValues
        ' source must be a MdeBelegPosition wrapper from this library, because DirectCast accepts
        ' no other implementation of the interface, and GetRealObject fails on Nothing.
        _realObject.CopyValues(DirectCast(source, MdeBelegPosition).GetRealObject, deepCopy, onlyInfos)
    End Sub

    ''' <summary>
    ''' Compares two MdeBelegPosition objects (i.e. equal pos)
    ''' </summary>
    ''' <param name="pos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function bEqual(pos As belteBex.MdeBelegPosition) As Boolean Implements belteBex.MdeBelegPosition.Equal
        ' pos has the same requirement as source in CopyValues.
        Return _realObject.Equal(DirectCast(pos, MdeBelegPosition).GetRealObject)
    End Function

    ''' <summary>
    ''' Sets the parent object passing the MdeBeleg. It also sets the sNewLevel and sMemoryStamp of the engine with sMemoryStamp so that 
    ''' there are no GetDatabaseChild calls. (Temporary links only).
    ''' </summary>
    ''' <param name="parent">gets the parent MdeBeleg object of the child MdeBelegPosition</param>
    ''' <remarks></remarks>
    Public Sub SetParent(parent As belteBex.MdeBeleg) Implements belteBex.MdeBelegPosition.SetParent
        ' Unlike the oParent setter, this goes through SetParentMdeBeleg. parent must be this
        ' library's MdeBeleg wrapper and not Nothing, since GetRealObject is called on it.
        _realObject.SetParentMdeBeleg(DirectCast(parent, MdeBeleg).GetRealObject)
    End Sub


    ''' <summary>
    ''' Dispose the COM Object
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements belteBex.MdeBelegPosition.Dispose
        ' Disposes the engine object itself, not just this wrapper. Any other wrapper around the
        ' same engine object is affected as well.
        _realObject.Dispose()
    End Sub

    ''' <summary>
    ''' Die gespeicherten MengenArt Werte setzen.
    ''' </summary>    
    ''' <param name="lMengeArt">Default = abfMengeBasis, abfMengeVerarb, blhMengeGeliefert</param>
    ''' <remarks></remarks>
    Public Function gcGetMenge(lMengeArt As OLSysIInterop90.AbfMengenEnum) As Decimal Implements belteBex.MdeBelegPosition.GetMenge
        Return _realObject.GetMenge(lMengeArt)
    End Function

    ''' <summary>
    ''' Get the MdeObjektEigenschaften of the pos in question
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns an MdeObjektEigenschaften</returns>
    ''' <remarks></remarks>

    Public ReadOnly Property Eigenschaften As belteBex.MdeObjektEigenschaften Implements belteBex.MdeBelegPosition.Eigenschaften
        Get
            ' Unlike the other child getters, there is no Nothing check here. Every read returns a
            ' new wrapper, even when the engine's Eigenschaften is Nothing.
            Return New MdeObjektEigenschaften(_realObject.Eigenschaften)
        End Get
    End Property
End Class
