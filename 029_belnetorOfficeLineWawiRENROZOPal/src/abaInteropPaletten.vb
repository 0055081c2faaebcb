' Exposes pallet objects to COM clients by wrapping engine objects: a single pallet position, a
' collection of pallet print entries, a collection of pallets and a collection of pallet
' positions. Each wrapper keeps the wrapped object in a private _realObject and forwards its
' members there; GetRealObject hands it back so other wrappers can unwrap arguments before passing
' them on. Child objects (parent, sub-positions, batches, serial numbers, error and user property
' collections) get a new wrapper on every read, so two reads of the same property are never the
' same object when compared with Is. The three collection classes inherit VBCollectionBase and
' feed it the wrapped collection through the GetRealEnumerator, GetRealItem and GetRealList
' overrides. A wrapper built with the parameterless constructor holds Nothing until bInitialize
' (where one exists) creates the wrapped object, so members must not be used before that call.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Integration.Paletten
Imports Microsoft.VisualBasic
Imports OLSys = Sagede.OfficeLine.Interop90.Mandant
Imports OLSysI = OLSysIInterop90
Imports Sagede.OfficeLine.Shared
Imports belnetor.OfficeLine.Wawi.RENROZO.Paletten
Imports sm = Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90



''' <summary>
''' COM-visible wrapper for one pallet position; ClassInterfaceType.None means COM clients see only
''' the members of the interface named in ComDefaultInterface, and every such member here reads or
''' writes the wrapped PalettePosition.
''' </summary>
<ProgId("lorroNix.abaPalettePos"), ComDefaultInterface(GetType(lorroNix._abaPalettePos)),
    Guid("3B704FA9-466C-4440-80CB-C1CDF50605BB"), ClassInterface(ClassInterfaceType.None)>
Public Class abaPalettePos
    Implements lorroNix.abaPalettePos

    ''' <summary>
    ''' The wrapped position; stays Nothing after the parameterless constructor until bInitialize
    ''' runs, and any forwarding member used before that throws NullReferenceException.
    ''' </summary>
    Private _realObject As PalettePosition

    ''' <summary>
    ''' Wraps an existing position; oParent and the SubPositionen collection build wrappers this
    ''' way.
    ''' </summary>
    Public Sub New(realObject As PalettePosition)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Parameterless constructor so COM clients can create the object through its ProgId;
    ''' bInitialize must follow before any other member is used.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Not part of the COM interface; .NET code uses it to unwrap a position, for example the Add
    ''' methods of abaPalettePositionen and ToLagerPosition.
    ''' </summary>
    Public Function GetRealObject() As PalettePosition
        Return _realObject
    End Function

    ''' <summary>
    ''' Returns Object because the parent is either a position or a pallet: a nested position yields
    ''' a new abaPalettePos of its parent position, a top-level one a new abaPalette of its
    ''' ParentPalette.
    ''' </summary>
    Public ReadOnly Property oParent As Object Implements lorroNix.abaPalettePos.oParent
        Get
            If _realObject.ParentPosition IsNot Nothing Then
                Return New abaPalettePos(_realObject.ParentPosition)
            End If

            Return New abaPalette(_realObject.ParentPalette)
        End Get
    End Property

    Public ReadOnly Property sVersandeinheit As String Implements lorroNix.abaPalettePos.sVersandeinheit
        Get
            Return _realObject.Versandeinheit
        End Get
    End Property

    Public ReadOnly Property nBelegjahr As Short Implements lorroNix.abaPalettePos.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
    End Property

    ''' <summary>
    ''' Builds a new interop ErrorCollection over the position's Errors on each read; callers that
    ''' keep the result keep that wrapper, not a live property.
    ''' </summary>
    Public ReadOnly Property oErrors As OLSysI.ErrorCollection Implements lorroNix.abaPalettePos.oErrors
        Get
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
        End Get
    End Property

    Public ReadOnly Property lStId As Integer Implements lorroNix.abaPalettePos.lStId
        Get
            Return _realObject.StID
        End Get
    End Property

    Public ReadOnly Property lReferenzStID As Integer Implements lorroNix.abaPalettePos.lReferenzStID
        Get
            Return _realObject.ReferenzStID
        End Get
    End Property

    Public ReadOnly Property nStuecklistenTyp As Short Implements lorroNix.abaPalettePos.nStuecklistenTyp
        Get
            Return _realObject.StuecklistenTyp
        End Get
    End Property

    Public ReadOnly Property sUrsprungsVersandeinheit As String Implements lorroNix.abaPalettePos.sUrsprungsVersandeinheit
        Get
            Return _realObject.UrsprungsVersandeinheit
        End Get
    End Property

    Public ReadOnly Property nUrsprungsBelegJahr As Short Implements lorroNix.abaPalettePos.nUrsprungsBelegJahr
        Get
            Return _realObject.UrsprungsBelegJahr
        End Get
    End Property


    Public ReadOnly Property cUrsprungsMenge As Decimal Implements lorroNix.abaPalettePos.cUrsprungsMenge
        Get
            Return _realObject.UrsprungsMenge
        End Get
    End Property

    Public ReadOnly Property sUrsprungsME As String Implements lorroNix.abaPalettePos.sUrsprungsME
        Get
            Return _realObject.UrsprungsME
        End Get
    End Property

    ''' <summary>
    ''' The only quantity-type member with a setter; the value goes straight to the wrapped
    ''' Mengeart, while SetMenge sets quantity and type together.
    ''' </summary>
    Public Property nMengeart As Short Implements lorroNix.abaPalettePos.nMengeart
        Get
            Return _realObject.Mengeart
        End Get
        Set(value As Short)
            _realObject.Mengeart = value
        End Set
    End Property

    Public ReadOnly Property nMengeartHandelseinheit As Short Implements lorroNix.abaPalettePos.nMengeartHandelseinheit
        Get
            Return _realObject.MengeartHandelseinheit
        End Get
    End Property

    Public ReadOnly Property nMengeartVerbrauchereinheit As Short Implements lorroNix.abaPalettePos.nMengeartVerbrauchereinheit
        Get
            Return _realObject.MengeartVerbrauchereinheit
        End Get
    End Property

    ''' <summary>
    ''' Read-only here; the quantity changes through SetMenge or SetMengeVerbrauchereinheit.
    ''' </summary>
    Public ReadOnly Property cMenge As Decimal Implements lorroNix.abaPalettePos.cMenge
        Get
            Return _realObject.Menge
        End Get
    End Property

    ''' <summary>
    ''' The basis, VK, EK, Lager and VP groups below each expose a conversion factor, a unit and a
    ''' decimal count, all read straight from the wrapped position without conversion.
    ''' </summary>
    Public ReadOnly Property cMengeBasis As Decimal Implements lorroNix.abaPalettePos.cMengeBasis
        Get
            Return _realObject.MengeBasis
        End Get
    End Property

    Public ReadOnly Property sMengeBasisEinheit As String Implements lorroNix.abaPalettePos.sMengeBasisEinheit
        Get
            Return _realObject.MengeBasisEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeBasisNKS As Short Implements lorroNix.abaPalettePos.nMengeBasisNKS
        Get
            Return _realObject.MengeBasisNKS
        End Get
    End Property

    Public ReadOnly Property cMengeVKUmrechnung As Decimal Implements lorroNix.abaPalettePos.cMengeVKUmrechnung
        Get
            Return _realObject.MengeVKUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeVKEinheit As String Implements lorroNix.abaPalettePos.sMengeVKEinheit
        Get
            Return _realObject.MengeVKEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeVKNKS As Short Implements lorroNix.abaPalettePos.nMengeVKNKS
        Get
            Return _realObject.MengeVKNKS
        End Get
    End Property

    Public ReadOnly Property cMengeEKUmrechnung As Decimal Implements lorroNix.abaPalettePos.cMengeEKUmrechnung
        Get
            Return _realObject.MengeEKUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeEKEinheit As String Implements lorroNix.abaPalettePos.sMengeEKEinheit
        Get
            Return _realObject.MengeEKEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeEKNKS As Short Implements lorroNix.abaPalettePos.nMengeEKNKS
        Get
            Return _realObject.MengeEKNKS
        End Get
    End Property

    Public ReadOnly Property cMengeLagerUmrechnung As Decimal Implements lorroNix.abaPalettePos.cMengeLagerUmrechnung
        Get
            Return _realObject.MengeLagerUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeLagerEinheit As String Implements lorroNix.abaPalettePos.sMengeLagerEinheit
        Get
            Return _realObject.MengeLagerEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeLagerNks As Short Implements lorroNix.abaPalettePos.nMengeLagerNks
        Get
            Return _realObject.MengeLagerNks
        End Get
    End Property

    Public ReadOnly Property cMengeVPUmrechnung As Decimal Implements lorroNix.abaPalettePos.cMengeVPUmrechnung
        Get
            Return _realObject.MengeVPUmrechnung
        End Get
    End Property

    Public ReadOnly Property sMengeVPEinheit As String Implements lorroNix.abaPalettePos.sMengeVPEinheit
        Get
            Return _realObject.MengeVPEinheit
        End Get
    End Property

    Public ReadOnly Property nMengeVPNKS As Short Implements lorroNix.abaPalettePos.nMengeVPNKS
        Get
            Return _realObject.MengeVPNKS
        End Get
    End Property

    ''' <summary>
    ''' The trade-unit and consumer-unit groups below follow the same pattern as the unit groups
    ''' above; none of these properties has a setter.
    ''' </summary>
    Public ReadOnly Property cMengeHandelseinheiten As Decimal Implements lorroNix.abaPalettePos.cMengeHandelseinheiten
        Get
            Return _realObject.MengeHandelseinheiten
        End Get
    End Property

    Public ReadOnly Property cMengeHandelseinheitUmrechnung As Decimal Implements lorroNix.abaPalettePos.cMengeHandelseinheitUmrechnung
        Get
            Return _realObject.MengeHandelseinheitUmrechnung
        End Get
    End Property

    Public ReadOnly Property nMengeHandelseinheitNks As Short Implements lorroNix.abaPalettePos.nMengeHandelseinheitNks
        Get
            Return _realObject.MengeHandelseinheitNks
        End Get
    End Property

    Public ReadOnly Property cMengeVerbrauchereinheitenJeHandelseinheit As Decimal Implements lorroNix.abaPalettePos.cMengeVerbrauchereinheitenJeHandelseinheit
        Get
            Return _realObject.MengeVerbrauchereinheitenJeHandelseinheit
        End Get
    End Property

    Public ReadOnly Property cMengeVerbrauchereinheiten As Decimal Implements lorroNix.abaPalettePos.cMengeVerbrauchereinheiten
        Get
            Return _realObject.MengeVerbrauchereinheiten
        End Get
    End Property

    ''' <summary>
    ''' The only member of the consumer-unit group typed Double instead of Decimal.
    ''' </summary>
    Public ReadOnly Property dMengeVerbrauchereinheitUmrechnung As Double Implements lorroNix.abaPalettePos.dMengeVerbrauchereinheitUmrechnung
        Get
            Return _realObject.MengeVerbrauchereinheitUmrechnung
        End Get
    End Property

    Public ReadOnly Property nMengeVerbrauchereinheitNks As Short Implements lorroNix.abaPalettePos.nMengeVerbrauchereinheitNks
        Get
            Return _realObject.MengeVerbrauchereinheitNks
        End Get
    End Property

    Public ReadOnly Property cNettogewicht As Decimal Implements lorroNix.abaPalettePos.cNettogewicht
        Get
            Return _realObject.Nettogewicht
        End Get
    End Property

    Public ReadOnly Property cBruttogewicht As Decimal Implements lorroNix.abaPalettePos.cBruttogewicht
        Get
            Return _realObject.Bruttogewicht
        End Get
    End Property

    Public ReadOnly Property cTaragewicht As Decimal Implements lorroNix.abaPalettePos.cTaragewicht
        Get
            Return _realObject.Taragewicht
        End Get
    End Property

    ''' <summary>
    ''' Each read wraps the position's UserProperties in a new interop collection.
    ''' </summary>
    Public ReadOnly Property UserProperties As OLSysI.UserPropertyCollection Implements lorroNix.abaPalettePos.UserProperties
        Get
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
    End Property

    ''' <summary>
    ''' The setter runs HandleString on the name before assigning, the getter passes the name to the
    ''' wrapped position as received.
    ''' </summary>
    Public Property UserDefinedProperty(name As String) As Object Implements lorroNix.abaPalettePos.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(value As Object)
            Sagede.Core.Tools.COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property

    ''' <summary>
    ''' Positions nest: each item of this collection wraps a child position, and its oParent returns
    ''' a wrapper of this position.
    ''' </summary>
    Public ReadOnly Property SubPositionen As lorroNix.abaPalettePositionen Implements lorroNix.abaPalettePos.SubPositionen
        Get
            Return New abaPalettePositionen(_realObject.SubPositionen)
        End Get
    End Property


    ''' <summary>
    ''' New batch collection wrapper on each read, over the wrapped position's Chargen.
    ''' </summary>
    Public ReadOnly Property chargen As lorroNix.abaChargen Implements lorroNix.abaPalettePos.chargen
        Get
            Return New abaChargen(_realObject.Chargen)
        End Get
    End Property

    ''' <summary>
    ''' New serial number collection wrapper on each read, over the wrapped position's
    ''' Seriennummern.
    ''' </summary>
    Public ReadOnly Property SerienNr As OLAbfILager90.SeriennummernEintraege Implements lorroNix.abaPalettePos.SerienNr
        Get
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintragCollection(_realObject.Seriennummern)
        End Get
    End Property

    Public ReadOnly Property sArtikelnummer As String Implements lorroNix.abaPalettePos.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property lAuspraegungId As Integer Implements lorroNix.abaPalettePos.lAuspraegungId
        Get
            Return _realObject.AuspraegungID
        End Get
    End Property

    Public ReadOnly Property sMengeneinheit As String Implements lorroNix.abaPalettePos.sMengeneinheit
        Get
            Return _realObject.Mengeneinheit
        End Get
    End Property

    Public ReadOnly Property sMEHandelseinheit As String Implements lorroNix.abaPalettePos.sMEHandelseinheit
        Get
            Return _realObject.MEHandelseinheit
        End Get
    End Property

    Public ReadOnly Property sMEVerbrauchereinheit As String Implements lorroNix.abaPalettePos.sMEVerbrauchereinheit
        Get
            Return _realObject.MEVerbrauchereinheit
        End Get
    End Property


    ''' <summary>
    ''' Replaces the wrapped object with a new PalettePosition bound to the unwrapped Mandant; man
    ''' must be the concrete interop Mandant class or DirectCast throws InvalidCastException. With
    ''' errors Nothing a new ApplicationStateInfo is passed instead of an unwrapped error
    ''' collection. Always returns True, and earlier wrappers of the old position keep pointing at
    ''' the old one.
    ''' </summary>
    Public Function bInitialize(man As OLSysI.Mandant, errors As OLSysI.ErrorCollection) As Boolean Implements lorroNix.abaPalettePos.bInitialize

        If (errors Is Nothing) Then
            _realObject = New PalettePosition(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, New ApplicationStateInfo())
        Else
            _realObject = New PalettePosition(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
        End If
        Return True
    End Function

    Public Sub RecalcPackschema(Optional refreshArtikel As Boolean = False) Implements lorroNix.abaPalettePos.RecalcPackschema
        _realObject.RecalcPackschema()
    End Sub

    ''' <summary>
    ''' The result is that of PalettePositionDataProvider.SetArtikel, called with the position's own
    ''' Mandant and the EK defaults 0, Nothing and 0 when the caller omits them; the last argument
    ''' is always Nothing.
    ''' </summary>
    Public Function bSetArtikel(sArtikelnummer As String, lAuspraegungId As Integer, Optional mengeEKUmrechnung As Decimal = 0, Optional mengeEKEinheit As String = Nothing, Optional mengeEKNKS As Short = 0) As Boolean Implements lorroNix.abaPalettePos.bSetArtikel
        Sagede.Core.Tools.COMInteropHelper.HandleString(sArtikelnummer)
        Return PalettePositionDataProvider.SetArtikel(_realObject.Mandant, _realObject, sArtikelnummer, lAuspraegungId, mengeEKUmrechnung, mengeEKEinheit, mengeEKNKS, Nothing)
    End Function

    ''' <summary>
    ''' bEK picks the overload. SetMenge(12, 1) forwards SetMenge(12, 1) and ignores unit and EK
    ''' values; SetMenge(12, 1, "kg", True, 2.5, 3) forwards SetMenge(12, "kg", 2.5, 3) and drops
    ''' nMengeart.
    ''' </summary>
    Public Sub SetMenge(cMenge As Decimal, nMengeart As Short, Optional mengeneinheit As String = "", Optional bEK As Boolean = False, Optional mengeEKUmrechnung As Decimal = 0, Optional mengeEKNKS As Short = 0) Implements lorroNix.abaPalettePos.SetMenge
        If bEK Then
            _realObject.SetMenge(cMenge, mengeneinheit, mengeEKUmrechnung, mengeEKNKS)
        Else
            _realObject.SetMenge(cMenge, nMengeart)
        End If

    End Sub

    ''' <summary>
    ''' The enum value is converted with CShort because the wrapped method takes a Short.
    ''' </summary>
    Public Sub SetMengeartHandelseinheit(nMengeart As OLSysI.AbfMengenEnum) Implements lorroNix.abaPalettePos.SetMengeartHandelseinheit
        _realObject.SetMengeartHandelseinheit(CShort(nMengeart))
    End Sub

    ''' <summary>
    ''' All five arguments are forwarded as given; omitted optional ones arrive as "" and 0.
    ''' </summary>
    Public Sub SetMengeVerbrauchereinheit(menge As Decimal, mengeart As Short, Optional Mengeneinheit As String = "", Optional MengeVerbrauchereinheitenJeHandelseinheit As Decimal = 0, Optional MengenUmrechnung As Decimal = 0) Implements lorroNix.abaPalettePos.SetMengeVerbrauchereinheit
        _realObject.SetMengeVerbrauchereinheit(menge, mengeart, Mengeneinheit, MengeVerbrauchereinheitenJeHandelseinheit, MengenUmrechnung)
    End Sub

    ''' <summary>
    ''' Same forwarding as SetMengeVerbrauchereinheit, without a quantity.
    ''' </summary>
    Public Sub SetMengeartVerbrauchereinheit(mengeart As Short, Optional Mengeneinheit As String = "", Optional MengeVerbrauchereinheitenJeHandelseinheit As Decimal = 0, Optional MengenUmrechnung As Decimal = 0) Implements lorroNix.abaPalettePos.SetMengeartVerbrauchereinheit
        _realObject.SetMengeartVerbrauchereinheit(mengeart, Mengeneinheit, MengeVerbrauchereinheitenJeHandelseinheit, MengenUmrechnung)
    End Sub

    ''' <summary>
    ''' Forwards the ek flag; RefreshMengen2 below forwards it to a separate wrapped method of the
    ''' same name.
    ''' </summary>
    Public Sub RefreshMengen(Optional ek As Boolean = False) Implements lorroNix.abaPalettePos.RefreshMengen
        _realObject.RefreshMengen(ek)
    End Sub

    Public Sub RefreshMengen2(Optional ek As Boolean = False) Implements lorroNix.abaPalettePos.RefreshMengen2
        _realObject.RefreshMengen2(ek)
    End Sub

    ''' <summary>
    ''' Plain forward to the wrapped Recalc with no arguments.
    ''' </summary>
    Public Sub Recalc() Implements lorroNix.abaPalettePos.Recalc
        _realObject.Recalc()
    End Sub

    Public Sub RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit() Implements lorroNix.abaPalettePos.RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit
        _realObject.RecalcMengenUmrechnungVerbrauchereinheitenJeHandelseinheit()
    End Sub

    ''' <summary>
    ''' The properties from here on read and write the wrapped position's field of the same name
    ''' with no checks.
    ''' </summary>
    Public Property bStuecklistenAndruck As Boolean Implements lorroNix.abaPalettePos.bStuecklistenAndruck
        Get
            Return _realObject.StuecklistenAndruck
        End Get
        Set(value As Boolean)
            _realObject.StuecklistenAndruck = value
        End Set
    End Property

    Public Property dtStatusDatum As Date Implements lorroNix.abaPalettePos.dtStatusDatum
        Get
            Return _realObject.StatusDatum
        End Get
        Set(value As Date)
            _realObject.StatusDatum = value
        End Set
    End Property

    ''' <summary>
    ''' Read side of the long text; the write side is the WriteOnly sLangtext below, and both use
    ''' the same Langtext of the wrapped position.
    ''' </summary>
    Public ReadOnly Property Langtext As String Implements lorroNix.abaPalettePos.Langtext
        Get
            Return _realObject.Langtext
        End Get
    End Property

    Public Property lAnzahlIEKartonProLage As Integer Implements lorroNix.abaPalettePos.lAnzahlIEKartonProLage
        Get
            Return _realObject.AnzahlIEKartonProLage
        End Get
        Set(value As Integer)
            _realObject.AnzahlIEKartonProLage = value
        End Set
    End Property

    Public Property lAnzahlLagen As Integer Implements lorroNix.abaPalettePos.lAnzahlLagen
        Get
            Return _realObject.AnzahlLagen
        End Get
        Set(value As Integer)
            _realObject.AnzahlLagen = value
        End Set
    End Property

    Public Property lSourceRefStID As Integer Implements lorroNix.abaPalettePos.lSourceRefStID
        Get
            Return _realObject.SourceRefStID
        End Get
        Set(value As Integer)
            _realObject.SourceRefStID = value
        End Set
    End Property

    Public Property lSourceStID As Integer Implements lorroNix.abaPalettePos.lSourceStID
        Get
            Return _realObject.SourceStID
        End Get
        Set(value As Integer)
            _realObject.SourceStID = value
        End Set
    End Property

    Public Property nSourceBelegJahr As Short Implements lorroNix.abaPalettePos.nSourceBelegJahr
        Get
            Return _realObject.SourceBelegJahr
        End Get
        Set(value As Short)
            _realObject.SourceBelegJahr = value
        End Set
    End Property

    Public Property sBezeichnung1 As String Implements lorroNix.abaPalettePos.sBezeichnung1
        Get
            Return _realObject.Bezeichnung1
        End Get
        Set(value As String)
            _realObject.Bezeichnung1 = value
        End Set
    End Property

    Public Property sBezeichnung2 As String Implements lorroNix.abaPalettePos.sBezeichnung2
        Get
            Return _realObject.Bezeichnung2
        End Get
        Set(value As String)
            _realObject.Bezeichnung2 = value
        End Set
    End Property

    Public Property sEANHandelseinheit As String Implements lorroNix.abaPalettePos.sEANHandelseinheit
        Get
            Return _realObject.EANHandelseinheit
        End Get
        Set(value As String)
            _realObject.EANHandelseinheit = value
        End Set
    End Property

    Public Property sEANHandelseinheitIndustrie As String Implements lorroNix.abaPalettePos.sEANHandelseinheitIndustrie
        Get
            Return _realObject.EANHandelseinheitIndustrie
        End Get
        Set(value As String)
            _realObject.EANHandelseinheitIndustrie = value
        End Set
    End Property

    Public Property sEANVerbrauchereinheit As String Implements lorroNix.abaPalettePos.sEANVerbrauchereinheit
        Get
            Return _realObject.EANVerbrauchereinheit
        End Get
        Set(value As String)
            _realObject.EANVerbrauchereinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the GUID as a string in both directions; no format is checked here.
    ''' </summary>
    Public Property sGuid As String Implements lorroNix.abaPalettePos.sGuid
        Get
            Return _realObject.GUID
        End Get
        Set(value As String)
            _realObject.GUID = value
        End Set
    End Property

    Public WriteOnly Property sLangtext As String Implements lorroNix.abaPalettePos.sLangtext
        Set(value As String)
            _realObject.Langtext = value
        End Set
    End Property

    Public Property sReferenzArtikelnummer As String Implements lorroNix.abaPalettePos.sReferenzArtikelnummer
        Get
            Return _realObject.ReferenzArtikelnummer
        End Get
        Set(value As String)
            _realObject.ReferenzArtikelnummer = value
        End Set
    End Property

    Public Property sSourceNVE As String Implements lorroNix.abaPalettePos.sSourceNVE
        Get
            Return _realObject.SourceNVE
        End Get
        Set(value As String)
            _realObject.SourceNVE = value
        End Set
    End Property

    Public Property StatusBearbeiter As String Implements lorroNix.abaPalettePos.StatusBearbeiter
        Get
            Return _realObject.StatusBearbeiter
        End Get
        Set(value As String)
            _realObject.StatusBearbeiter = value
        End Set
    End Property

    Public Function bInit(Versandeinheit As String, BelegJahr As Short, StID As Integer) As Boolean Implements lorroNix.abaPalettePos.bInit

    End Function

    ''' <summary>
    ''' Returns the wrapped Validate result, called with Nothing for both of its arguments.
    ''' </summary>
    Public Function bValidate() As Boolean Implements lorroNix.abaPalettePos.bValidate
        Return _realObject.Validate(Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Converts the position passed in, not this instance; palpos must be an abaPalettePos or CType
    ''' throws InvalidCastException, and the converted result is wrapped in a new AbfLagerPosition.
    ''' </summary>
    Public Function ToLagerPosition(palpos As lorroNix.abaPalettePos) As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.abaPalettePos.ToLagerPosition
        Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(PalettenConvertor.ToLagerPosition(CType(palpos, abaPalettePos).GetRealObject))
    End Function


    Public Property oLagerPosition As OLAbfILager90.clsAbfLagerPosition Implements lorroNix.abaPalettePos.oLagerPosition
        Get
            ' Runs a new conversion of this position on every read, so each read returns a
            ' distinct AbfLagerPosition.
            Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.AbfLagerPosition(PalettenConvertor.ToLagerPosition(_realObject))
        End Get

        Set(value As OLAbfILager90.clsAbfLagerPosition)

        End Set
    End Property

    ''' <summary>
    ''' Sort order is fixed to ByPosition here, whereas abaPaletten.ToPalPosReferenceCollection lets
    ''' the caller choose and defaults to NONE.
    ''' </summary>
    Public Function ToPalPosReferenzen() As lorroNix.abaPalPosReferenzen Implements lorroNix.abaPalettePos.ToPalPosReferenzen
        Return New PalettePosReferenceCol(_realObject.ToPalPosReferenceCollection(abaEnumPal.PalettenPosRefSortEnum.ByPosition))
    End Function
End Class


''' <summary>
''' COM-visible collection of pallet print entries; VBCollectionBase supplies indexing, enumeration
''' and removal from the three GetReal overrides, while Add, Count and key lookups go to the wrapped
''' collection directly.
''' </summary>
<ProgId("lorroNix.abaPaletteDruckCol"), ComDefaultInterface(GetType(lorroNix._abaPaletteDruckCol)),
    Guid("F4FD3C41-348E-453D-9A57-A9ABC5B72F02"), ClassInterface(ClassInterfaceType.None)>
Public Class abaPaletteDruckCol
    Inherits sm.VBCollectionBase(Of abaPaletteDruck, IPaletteDruck)
    Implements lorroNix.abaPaletteDruckCol

    ''' <summary>
    ''' Wrapped collection; Nothing after the parameterless constructor, and this class has no
    ''' bInitialize to fill it.
    ''' </summary>
    Private _realObject As PaletteDruckCollection

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Wraps an existing collection of print entries.
    ''' </summary>
    Public Sub New(realObject As PaletteDruckCollection)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Implements IEnumerable.GetEnumerator under another name; it and the public GetEnumerator
    ''' below both return the base class enumeration.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return GetEnumerator1()
    End Function

    ''' <summary>
    ''' Default indexer by position; the item comes from the base class, which draws on GetRealList.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(index As Integer) As lorroNix.abaPaletteDruck Implements lorroNix._abaPaletteDruckCol.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Public Function GetRealObject() As PaletteDruckCollection
        Return _realObject
    End Function

    ''' <summary>
    ''' The item must be an abaPaletteDruck or CType throws InvalidCastException; the unwrapped
    ''' entry is what gets added.
    ''' </summary>
    Public Sub Add(item As lorroNix.abaPaletteDruck) Implements lorroNix.abaPaletteDruckCol.Add
        _realObject.Add(CType(item, abaPaletteDruck).GetRealObject)
    End Sub

    ''' <summary>
    ''' The key is written to the entry's own CollectionKey before it is added, so the entry already
    ''' carries its key when the collection receives it; bExists and oItemByKey then take the same
    ''' key.
    ''' </summary>
    Public Sub AddWithKey(item As lorroNix.abaPaletteDruck, key As String) Implements lorroNix.abaPaletteDruckCol.AddWithKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        CType(item, abaPaletteDruck).GetRealObject.CollectionKey = key
        _realObject.Add(CType(item, abaPaletteDruck).GetRealObject)
    End Sub

    Public ReadOnly Property Count As Integer Implements lorroNix.abaPaletteDruckCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns Object for the COM interface; the value is the Boolean from the wrapped Contains.
    ''' </summary>
    Public Function bExists(key As String) As Object Implements lorroNix.abaPaletteDruckCol.bExists
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        Return _realObject.Contains(key)
    End Function

    ''' <summary>
    ''' Looks the entry up in the wrapped collection and wraps it in a new abaPaletteDruck on each
    ''' call.
    ''' </summary>
    Public Function oItemByKey(key As String) As lorroNix.abaPaletteDruck Implements lorroNix.abaPaletteDruckCol.oItemByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        Return New abaPaletteDruck(_realObject.Item(key))
    End Function

    ''' <summary>
    ''' Shadows the base Remove so COM callers remove by position through the base RemoveAt.
    ''' </summary>
    Public Shadows Sub Remove(index As Integer) Implements lorroNix.abaPaletteDruckCol.Remove
        Mybase.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Hands the base class the wrapped collection's enumerator, yielding the unwrapped entries.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Key lookup for the base class; the key goes through HandleString before the wrapped Item is
    ''' read.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property GetRealItem(index As String) As IPaletteDruck
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(index)
            Return _realObject.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Gives the base class the wrapped collection as its list, which its index access and RemoveAt
    ''' work on.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of IPaletteDruck)
        Get
            If _realObject Is Nothing Then
                _realObject = Nothing
            End If

            Return _realObject
        End Get
    End Property


    ''' <summary>
    ''' Plain forward of the wrapped collection's ContinuousPrintingPossible.
    ''' </summary>
    Public Function ContinuousPrintingPossible() As Boolean Implements lorroNix.abaPaletteDruckCol.ContinuousPrintingPossible
        Return _realObject.ContinuousPrintingPossible
    End Function
End Class

''' <summary>
''' COM-visible collection of pallets; beside the shared collection pattern it exposes load-carrier
''' data, two-key sorting, cloning and the conversion to a position reference collection.
''' </summary>
<ProgId("lorroNix.abaPaletten"), ComDefaultInterface(GetType(lorroNix._abaPaletten)),
    Guid("3D06DEF4-0E3C-433E-8C25-28122B2B8A62"), ClassInterface(ClassInterfaceType.None)>
Public Class abaPaletten
    Inherits sm.VBCollectionBase(Of abaPalette, IPalette)
    Implements lorroNix.abaPaletten

    ''' <summary>
    ''' Wrapped pallet collection; Nothing until bInitialize runs or the second constructor supplies
    ''' it.
    ''' </summary>
    Private _realObject As PalettenCollection

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Wraps an existing pallet collection; Clone uses this to return its copy.
    ''' </summary>
    Public Sub New(realObject As PalettenCollection)
        _realObject = realObject
    End Sub

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return GetEnumerator1()
    End Function

    Default Public Overloads ReadOnly Property Item(index As Integer) As lorroNix.abaPalette Implements lorroNix._abaPaletten.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Public Function GetRealObject() As PalettenCollection
        Return _realObject
    End Function


    ''' <summary>
    ''' Creates a new PalettenCollection for the unwrapped Mandant, always with Nothing as the
    ''' second argument and with Nothing for errors when none is given, unlike abaPalettePos which
    ''' substitutes an ApplicationStateInfo. Returns True as Object.
    ''' </summary>
    Public Function bInitialize(man As OLSysI.Mandant, errors As OLSysI.ErrorCollection) As Object Implements lorroNix.abaPaletten.bInitialize
        If (errors Is Nothing) Then
            _realObject = New PalettenCollection(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Nothing, Nothing)
        Else
            _realObject = New PalettenCollection(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Nothing, DirectCast(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
        End If
        Return True
    End Function

    Public Sub Add(pal As lorroNix.abaPalette) Implements lorroNix.abaPaletten.Add
        _realObject.Add(CType(pal, abaPalette).GetRealObject)
    End Sub

    ''' <summary>
    ''' As in the print collection, the key is written to the pallet's CollectionKey before it is
    ''' added.
    ''' </summary>
    Public Sub AddWithKey(pal As lorroNix.abaPalette, key As String) Implements lorroNix.abaPaletten.AddWithKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        CType(pal, abaPalette).GetRealObject.CollectionKey = key
        _realObject.Add(CType(pal, abaPalette).GetRealObject)
    End Sub

    Public ReadOnly Property Count As Integer Implements lorroNix.abaPaletten.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Load-carrier name and length below are read-only values of the wrapped collection.
    ''' </summary>
    Public ReadOnly Property sLadungstraeger As String Implements lorroNix.abaPaletten.sLadungstraeger
        Get
            Return _realObject.Ladungstraeger
        End Get
    End Property

    Public ReadOnly Property cLadungstraegerLaenge As Decimal Implements lorroNix.abaPaletten.cLadungstraegerLaenge
        Get
            Return _realObject.LadungstraegerLaenge
        End Get
    End Property

    ''' <summary>
    ''' Returns the wrapped Contains result boxed as Object.
    ''' </summary>
    Public Function bExists(key As String) As Object Implements lorroNix.abaPaletten.bExists
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        Return _realObject.Contains(key)
    End Function

    ''' <summary>
    ''' New abaPalette wrapper for each lookup by key.
    ''' </summary>
    Public Function oItemByKey(key As String) As lorroNix.abaPalette Implements lorroNix.abaPaletten.oItemByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        Return New abaPalette(_realObject.Item(key))
    End Function

    ''' <summary>
    ''' Shadows the base Remove so removal by position goes through the base RemoveAt.
    ''' </summary>
    Public Shadows Sub Remove(index As Integer) Implements lorroNix.abaPaletten.Remove
        MyBase.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Two sort keys, each with its own direction; with only SortOrder1 given, ties fall to
    ''' SortPalettenByNVE ascending.
    ''' </summary>
    Public Sub sortBy(SortOrder1 As lorroNix.SortPaletten, Optional desc As Boolean = False, Optional SortOrder2 As lorroNix.SortPaletten = lorroNix.SortPaletten.SortPalettenByNVE, Optional desc2 As Boolean = False) Implements lorroNix.abaPaletten.sortBy
        _realObject.SortBy(SortOrder1, desc, SortOrder2, desc2)
    End Sub

    ''' <summary>
    ''' Shadows the base Clear and empties the wrapped collection directly.
    ''' </summary>
    Public Shadows Sub Clear() Implements lorroNix.abaPaletten.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Calls GetLadungstraegerCollection with True and wraps the result in a new jallaRexCol.
    ''' </summary>
    Public Function oGetLadungstraegerCollection(man As OLSysI.Mandant) As lorroNix.jallaRexCol Implements lorroNix.abaPaletten.oGetLadungstraegerCollection
        Return New jallaRexCol(_realObject.GetLadungstraegerCollection(True))
    End Function

    ''' <summary>
    ''' Enumerator of the wrapped pallets, used by the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Key lookup for the base class, passing the key through HandleString first.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property GetRealItem(index As String) As IPalette
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(index)
            Return _realObject.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Gives the base class the wrapped collection as its list.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As IList(Of IPalette)
        Get
            If _realObject Is Nothing Then
                _realObject = Nothing
            End If

            Return _realObject
        End Get
    End Property


    ''' <summary>
    ''' Wraps the result of the wrapped Clone in a new abaPaletten.
    ''' </summary>
    Public Function Clone() As lorroNix.abaPaletten Implements lorroNix.abaPaletten.Clone
        Return New abaPaletten(_realObject.Clone)
    End Function

    ''' <summary>
    ''' Passes the caller's sort mode to the wrapped conversion and wraps the result in a new
    ''' PalettePosReferenceCol.
    ''' </summary>
    Public Function ToPalPosReferenceCollection(Optional Sort As lorroNix.PalettenPosRefSortModeEnum = lorroNix.PalettenPosRefSortModeEnum.NONE) As lorroNix.abaPalPosReferenzen Implements lorroNix.abaPaletten.ToPalPosReferenceCollection
        Return New PalettePosReferenceCol(_realObject.ToPalPosReferenceCollection(Sort))
    End Function
End Class

''' <summary>
''' COM-visible collection of pallet positions, returned by abaPalettePos.SubPositionen.
''' </summary>
<ProgId("lorroNix.abaPalettePositionen"), ComDefaultInterface(GetType(lorroNix._abaPalettePositionen)),
 Guid("D8AED93F-0F23-4B60-AD89-660373F67E37"), ClassInterface(ClassInterfaceType.None)>
Public Class abaPalettePositionen
    Inherits sm.VBCollectionBase(Of abaPalettePos, IPalettePosition)
    Implements lorroNix.abaPalettePositionen

    ''' <summary>
    ''' Wrapped position collection; the parameterless constructor leaves it Nothing and this class
    ''' has no bInitialize.
    ''' </summary>
    Private _realObject As PalettePositionenCollection

    Public Sub New()

    End Sub

    Public Sub New(realObject As PalettePositionenCollection)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As PalettePositionenCollection
        Return _realObject
    End Function

    ''' <summary>
    ''' The position must be an abaPalettePos; its key goes into CollectionKey before the unwrapped
    ''' position is added.
    ''' </summary>
    Public Overloads Sub AddWithKey(palPos As lorroNix.abaPalettePos, key As String) Implements lorroNix.abaPalettePositionen.AddWithKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        CType(palPos, abaPalettePos).GetRealObject.CollectionKey = key
        _realObject.Add(CType(palPos, abaPalettePos).GetRealObject)
    End Sub

    Public Overloads Sub Add(oPalPos As lorroNix.abaPalettePos) Implements lorroNix.abaPalettePositionen.Add
        _realObject.Add(CType(oPalPos, abaPalettePos).GetRealObject)
    End Sub

    ''' <summary>
    ''' Unlike the other two collections this indexer is not marked Default, so .NET callers must
    ''' name Item explicitly.
    ''' </summary>
    Public Overloads ReadOnly Property Item(Index As Integer) As lorroNix.abaPalettePos Implements lorroNix._abaPalettePositionen.Item
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements lorroNix.abaPalettePositionen.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Resolves the key through the base class Item(key), which uses GetRealItem, instead of
    ''' wrapping the item here as the other collections do.
    ''' </summary>
    Public Function oItemByKey(key As String) As lorroNix.abaPalettePos Implements lorroNix.abaPalettePositionen.oItemByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(key)
        Return MyBase.Item(key)
    End Function

    ''' <summary>
    ''' Removal by position through the base RemoveAt.
    ''' </summary>
    Public Shadows Sub Remove(index As Integer) Implements lorroNix.abaPalettePositionen.Remove
        MyBase.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Both enumerator methods return the base class enumeration.
    ''' </summary>
    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Public Function GetEnumerator() As IEnumerator
        Return GetEnumerator1()
    End Function

    ''' <summary>
    ''' Enumerator of the wrapped positions, used by the base class.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Key lookup for the base class through the wrapped collection, after HandleString.
    ''' </summary>
    Protected Overloads Overrides ReadOnly Property GetRealItem(key As String) As IPalettePosition
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return _realObject.Item(key)
        End Get
    End Property

    ''' <summary>
    ''' Returns the wrapped collection itself as the list the base class indexes.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of IPalettePosition)
        Get
            Return _realObject
        End Get
    End Property

End Class
