Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.RENROZO.Basic

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.Interop
''' <summary>
''' COM clients create this class by the ProgId and reach it only through the ComDefaultInterface.
''' ClassInterfaceType.None stops a class interface from being generated, so members added here are
''' invisible to COM unless the interface declares them. Changing the ProgId or Guid cuts off
''' clients registered against the current values.
''' </summary>
<ProgId("belviMex.EtikettenConfig"), ComDefaultInterface(GetType(belviMex._EtikettenConfig)), ClassInterface(ClassInterfaceType.None), Guid("d7701fcb-3723-4e5c-84b5-060987067b9d")> _
Public Class EtikettenConfig
    Implements belviMex.EtikettenConfig
    ''' <summary>
    ''' Every member delegates to this object and the wrapper keeps no state of its own. Whatever
    ''' one caller writes through a wrapper is visible to every other wrapper around the same
    ''' instance.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig
    ''' <summary>
    ''' COM activation by ProgId needs a public parameterless constructor. This one starts from a
    ''' fresh, default configuration.
    ''' </summary>
    Public Sub New()
        ' Each wrapper made this way owns a fresh wrapped configuration, so it shares state with
        ' no other wrapper until GetRealObject hands the inner object out or that object is passed
        ' to the other constructor.
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig
    End Sub
    ''' <summary>
    ''' Wraps an existing configuration without copying it. Nothing is not rejected here; it only
    ''' fails at the first member access.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig)
        ' Only the reference is kept. Two wrappers built from one object read and write the same
        ' configuration, and a later reassignment of the caller's variable does not reach this
        ' field.
        _realObject = realObject
    End Sub
    ''' <summary>
    ''' Hands out the wrapped instance itself, not a copy. Equals uses it to unwrap the other side,
    ''' and changes made through the returned object show up in this wrapper.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig
        ' Returns the field exactly as stored, so for a wrapper built around Nothing this call
        ' gives Nothing back instead of failing; the other members dereference the field and fail
        ' there.
        Return _realObject
    End Function
    ''' <summary>
    ''' Read-only for COM clients, and it maps to a differently named member of the wrapped object.
    ''' bSerienNr below follows the same pattern.
    ''' </summary>
    Public ReadOnly Property bChargen() As Boolean Implements belviMex.EtikettenConfig.bChargen
        Get
            ' No setter is declared, so COM clients cannot change this flag. Each read fetches
            ' MitChargen again, so a change made on the wrapped object shows up on the next read.
            Return _realObject.MitChargen
        End Get
    End Property
    Public ReadOnly Property bSerienNr() As Boolean Implements belviMex.EtikettenConfig.bSerienNr
        Get
            ' Same read-only mapping as bChargen, here onto MitSeriennummern. The COM name and the
            ' wrapped name differ, so a search for either name alone does not find both ends of
            ' the mapping.
            Return _realObject.MitSeriennummern
        End Get
    End Property
    ''' <summary>
    ''' The Mandant must be the Sagede interop implementation. Any other implementation of the
    ''' interface makes DirectCast throw InvalidCastException, and Nothing passes the cast but fails
    ''' on GetRealObject.
    ''' </summary>
    Public Function PickPlatz(ByVal man As OLSysIInterop90.Mandant) As String Implements belviMex.EtikettenConfig.PickPlatz
        ' The cast and GetRealObject are evaluated before the wrapped PickPlatz runs, so a wrong
        ' or missing Mandant fails before the configuration is touched. The String result is
        ' passed back unchanged.
        Return _realObject.PickPlatz(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function
    ''' <summary>
    ''' The wrapper adds nothing to the Boolean result; it only decides which argument the wrapped
    ''' ValidatePalettenEtikett receives, so the validation rules and any reported errors all come
    ''' from the wrapped class.
    ''' </summary>
    Public Function bValidatePalettenEtikett(ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belviMex.EtikettenConfig.bValidatePalettenEtikett
        ' A missing error collection is handled here, because calling GetRealObject on Nothing
        ' would throw before validation ran.
        If (errors Is Nothing) Then
            ' The cast gives Nothing a static type, so the call binds to the
            ' ValidatePalettenEtikett overload taking ApplicationStateInfo and does not rely on
            ' overload resolution for an untyped Nothing.
            Return _realObject.ValidatePalettenEtikett(DirectCast(Nothing, Sagede.OfficeLine.Shared.ApplicationStateInfo))
        Else
            ' The collection must be the Sagede interop ErrorCollection. Other implementations
            ' make DirectCast throw InvalidCastException.
            Return _realObject.ValidatePalettenEtikett(DirectCast(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
        End If
    End Function
    ''' <summary>
    ''' Properties from here on forward straight to the wrapped object. The wrapper adds no range or
    ''' consistency checks, so any such rules live in the wrapped class.
    ''' </summary>
    Public Property Artikelnummer() As String Implements belviMex.EtikettenConfig.Artikelnummer
        Get
            ' Getters hold no copy. Every read goes to the wrapped object, so a value changed
            ' through GetRealObject or through another wrapper around the same object is what the
            ' next read returns.
            Return _realObject.Artikelnummer
        End Get
        Set(ByVal value As String)
            ' Every string setter passes the incoming COM value through HandleString before
            ' storing it. New string properties should keep the same step so all strings from COM
            ' clients are treated alike.
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            ' The assignment runs only after HandleString returns, so if that call throws, the
            ' wrapped Artikelnummer keeps its previous value.
            _realObject.Artikelnummer = value
        End Set
    End Property
    Public Property AuspraegungId() As Integer Implements belviMex.EtikettenConfig.AuspraegungId
        Get
            ' The id is returned as stored; the wrapper does not check that it refers to anything,
            ' so 0 comes back as 0.
            Return _realObject.AuspraegungId
        End Get
        Set(ByVal value As Integer)
            ' Zero and negative ids are forwarded unchanged; any lookup or validation by this id
            ' is left to the wrapped object.
            _realObject.AuspraegungId = value
        End Set
    End Property
    Public Property Bezeichnung1() As String Implements belviMex.EtikettenConfig.Bezeichnung1
        Get
            ' Bezeichnung1 and Bezeichnung2 are separate fields on the wrapped object; writing one
            ' through this wrapper leaves the other as it was.
            Return _realObject.Bezeichnung1
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Bezeichnung1 = value
        End Set
    End Property
    Public Property Bezeichnung2() As String Implements belviMex.EtikettenConfig.Bezeichnung2
        Get
            Return _realObject.Bezeichnung2
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Bezeichnung2 = value
        End Set
    End Property
    Public Property ChargennummerManuelleEingabe() As Short Implements belviMex.EtikettenConfig.ChargennummerManuelleEingabe
        Get
            ' Exposed to COM as Short with no list of allowed values in the wrapper, so whatever
            ' number the wrapped property holds is returned to the caller.
            Return _realObject.ChargennummerManuelleEingabe
        End Get
        Set(ByVal value As Short)
            ' Any Short, including negative values, is forwarded; the wrapper maps no number to an
            ' option and rejects none.
            _realObject.ChargennummerManuelleEingabe = value
        End Set
    End Property
    ''' <summary>
    ''' Prefix, rule and suffix are three independent properties. The wrapper never combines them,
    ''' so setting only a prefix changes nothing else visible through this class.
    ''' </summary>
    Public Property ChargennummerPraefix() As String Implements belviMex.EtikettenConfig.ChargennummerPraefix
        Get
            Return _realObject.ChargennummerPraefix
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ChargennummerPraefix = value
        End Set
    End Property
    ''' <summary>
    ''' The Integer rule value goes through unmapped, so its meaning is decided entirely by the code
    ''' that reads it from the wrapped object.
    ''' </summary>
    Public Property ChargennummerRegel() As Integer Implements belviMex.EtikettenConfig.ChargennummerRegel
        Get
            Return _realObject.ChargennummerRegel
        End Get
        Set(ByVal value As Integer)
            _realObject.ChargennummerRegel = value
        End Set
    End Property
    Public Property ChargennummerSuffix() As String Implements belviMex.EtikettenConfig.ChargennummerSuffix
        Get
            Return _realObject.ChargennummerSuffix
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ChargennummerSuffix = value
        End Set
    End Property
    ''' <summary>
    ''' The COM name ChargenPflicht reaches Chargenpflicht on the wrapped class. VB resolves member
    ''' names case-insensitively, so the casing difference has no effect.
    ''' </summary>
    Public Property ChargenPflicht() As Short Implements belviMex.EtikettenConfig.ChargenPflicht
        Get
            Return _realObject.Chargenpflicht
        End Get
        Set(ByVal value As Short)
            _realObject.Chargenpflicht = value
        End Set
    End Property
    Public Property ChargenSonderregel() As String Implements belviMex.EtikettenConfig.ChargenSonderregel
        Get
            Return _realObject.ChargenSonderregel
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ChargenSonderregel = value
        End Set
    End Property
    ''' <summary>
    ''' Short setting forwarded without translation. The other Chargenwechsel properties are stored
    ''' alongside it, and the wrapper evaluates none of them together.
    ''' </summary>
    Public Property ChargenwechselJeFertigungsauftrag() As Short Implements belviMex.EtikettenConfig.ChargenwechselJeFertigungsauftrag
        Get
            Return _realObject.ChargenwechselJeFertigungsauftrag
        End Get
        Set(ByVal value As Short)
            _realObject.ChargenwechselJeFertigungsauftrag = value
        End Set
    End Property
    Public Property ChargenwechselNachDatumswechsel() As Short Implements belviMex.EtikettenConfig.ChargenwechselNachDatumswechsel
        Get
            Return _realObject.ChargenwechselNachDatumswechsel
        End Get
        Set(ByVal value As Short)
            _realObject.ChargenwechselNachDatumswechsel = value
        End Set
    End Property
    ''' <summary>
    ''' ChargenwechselNachMenge and ChargenwechselNachMengeDiff are forwarded independently. The
    ''' wrapper checks no relation between them, so a Diff larger than the amount is passed on as
    ''' written.
    ''' </summary>
    Public Property ChargenwechselNachMenge() As Decimal Implements belviMex.EtikettenConfig.ChargenwechselNachMenge
        Get
            Return _realObject.ChargenwechselNachMenge
        End Get
        Set(ByVal value As Decimal)
            _realObject.ChargenwechselNachMenge = value
        End Set
    End Property
    Public Property ChargenwechselNachMengeDiff() As Decimal Implements belviMex.EtikettenConfig.ChargenwechselNachMengeDiff
        Get
            Return _realObject.ChargenwechselNachMengeDiff
        End Get
        Set(ByVal value As Decimal)
            _realObject.ChargenwechselNachMengeDiff = value
        End Set
    End Property
    ''' <summary>
    ''' As with the other Chargenwechsel switches, the Short is returned as stored; 0 and negative
    ''' values are not filtered out here.
    ''' </summary>
    Public Property ChargenwechselNachSchicht() As Short Implements belviMex.EtikettenConfig.ChargenwechselNachSchicht
        Get
            Return _realObject.ChargenwechselNachSchicht
        End Get
        Set(ByVal value As Short)
            _realObject.ChargenwechselNachSchicht = value
        End Set
    End Property
    ''' <summary>
    ''' The time value and its unit in ChargenwechselNachZeitME are separate properties. Changing
    ''' the unit through the wrapper does not rescale the number, so a value of 30 is still passed
    ''' on as 30.
    ''' </summary>
    Public Property ChargenwechselNachZeit() As Decimal Implements belviMex.EtikettenConfig.ChargenwechselNachZeit
        Get
            Return _realObject.ChargenwechselNachZeit
        End Get
        Set(ByVal value As Decimal)
            _realObject.ChargenwechselNachZeit = value
        End Set
    End Property
    Public Property ChargenwechselNachZeitME() As String Implements belviMex.EtikettenConfig.ChargenwechselNachZeitME
        Get
            Return _realObject.ChargenwechselNachZeitME
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ChargenwechselNachZeitME = value
        End Set
    End Property
    ''' <summary>
    ''' Decimal keeps decimal fractions exact, so a factor such as 0.1 is passed on exactly, unlike
    ''' the Double used for UmrechnungVerbrauchereinheit.
    ''' </summary>
    Public Property CUinVKME() As Decimal Implements belviMex.EtikettenConfig.CUinVKME
        Get
            Return _realObject.CUinVKME
        End Get
        Set(ByVal value As Decimal)
            _realObject.CUinVKME = value
        End Set
    End Property
    ''' <summary>
    ''' The code is forwarded after HandleString; the wrapper checks neither length nor content, so
    ''' an empty string or letters are passed on.
    ''' </summary>
    Public Property EANHandelseinheit() As String Implements belviMex.EtikettenConfig.EANHandelseinheit
        Get
            Return _realObject.EANHandelseinheit
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.EANHandelseinheit = value
        End Set
    End Property
    ''' <summary>
    ''' EANPalette, EANUnterVP and EANHandelseinheit are independent strings; setting one through
    ''' the wrapper never updates the others.
    ''' </summary>
    Public Property EANPalette() As String Implements belviMex.EtikettenConfig.EANPalette
        Get
            Return _realObject.EANPalette
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.EANPalette = value
        End Set
    End Property
    Public Property EANUnterVP() As String Implements belviMex.EtikettenConfig.EANUnterVP
        Get
            Return _realObject.EANUnterVP
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.EANUnterVP = value
        End Set
    End Property
    ''' <summary>
    ''' FAChargeOhneMHDWechsel and IstChargeOhneMHD are separate flags on the wrapped object;
    ''' writing one through the wrapper leaves the other unchanged.
    ''' </summary>
    Public Property FAChargeOhneMHDWechsel() As Boolean Implements belviMex.EtikettenConfig.FAChargeOhneMHDWechsel
        Get
            Return _realObject.FAChargeOhneMHDWechsel
        End Get
        Set(ByVal value As Boolean)
            _realObject.FAChargeOhneMHDWechsel = value
        End Set
    End Property
    ''' <summary>
    ''' Brutto and Netto are forwarded as two separate values. The wrapper does not keep Netto at or
    ''' below Brutto, so a pair such as 10 Brutto and 12 Netto is passed on.
    ''' </summary>
    Public Property GewichtBasisBrutto() As Decimal Implements belviMex.EtikettenConfig.GewichtBasisBrutto
        Get
            Return _realObject.GewichtBasisBrutto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtBasisBrutto = value
        End Set
    End Property
    Public Property GewichtBasisNetto() As Decimal Implements belviMex.EtikettenConfig.GewichtBasisNetto
        Get
            Return _realObject.GewichtBasisNetto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtBasisNetto = value
        End Set
    End Property
    ''' <summary>
    ''' The Basis, LME, VK and VP weights are each forwarded on their own; none is recalculated by
    ''' the wrapper when another weight or a conversion factor changes.
    ''' </summary>
    Public Property GewichtLMEBrutto() As Decimal Implements belviMex.EtikettenConfig.GewichtLMEBrutto
        Get
            Return _realObject.GewichtLMEBrutto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtLMEBrutto = value
        End Set
    End Property
    Public Property GewichtLMENetto() As Decimal Implements belviMex.EtikettenConfig.GewichtLMENetto
        Get
            Return _realObject.GewichtLMENetto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtLMENetto = value
        End Set
    End Property
    ''' <summary>
    ''' A Decimal such as 12.345 is passed on exactly; the wrapper applies no rounding to any
    ''' weight.
    ''' </summary>
    Public Property GewichtVKBrutto() As Decimal Implements belviMex.EtikettenConfig.GewichtVKBrutto
        Get
            Return _realObject.GewichtVKBrutto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtVKBrutto = value
        End Set
    End Property
    Public Property GewichtVKNetto() As Decimal Implements belviMex.EtikettenConfig.GewichtVKNetto
        Get
            Return _realObject.GewichtVKNetto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtVKNetto = value
        End Set
    End Property
    Public Property GewichtVPBrutto() As Decimal Implements belviMex.EtikettenConfig.GewichtVPBrutto
        Get
            Return _realObject.GewichtVPBrutto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtVPBrutto = value
        End Set
    End Property
    Public Property GewichtVPNetto() As Decimal Implements belviMex.EtikettenConfig.GewichtVPNetto
        Get
            Return _realObject.GewichtVPNetto
        End Get
        Set(ByVal value As Decimal)
            _realObject.GewichtVPNetto = value
        End Set
    End Property
    ''' <summary>
    ''' Unit string for the Handelseinheit, kept apart from UmrechnungHandelseinheit; changing the
    ''' unit here does not alter the factor.
    ''' </summary>
    Public Property HandelseinheitME() As String Implements belviMex.EtikettenConfig.HandelseinheitME
        Get
            Return _realObject.HandelseinheitME
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.HandelseinheitME = value
        End Set
    End Property
    ''' <summary>
    ''' Boolean forwarded directly; the wrapper does not tie it to MHD or any other property.
    ''' </summary>
    Public Property IstChargeOhneMHD() As Boolean Implements belviMex.EtikettenConfig.IstChargeOhneMHD
        Get
            Return _realObject.IstChargeOhneMHD
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstChargeOhneMHD = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this flag through the wrapper does not change Lagen, StckLage or any other palette
    ''' value; any such follow-up happens only if the wrapped setter does it.
    ''' </summary>
    Public Property IstPalettenArtikel() As Boolean Implements belviMex.EtikettenConfig.IstPalettenArtikel
        Get
            Return _realObject.IstPalettenArtikel
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstPalettenArtikel = value
        End Set
    End Property
    Public Property IstScannerMHDAutovergabe() As Boolean Implements belviMex.EtikettenConfig.IstScannerMHDAutovergabe
        Get
            Return _realObject.IstScannerMHDAutovergabe
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstScannerMHDAutovergabe = value
        End Set
    End Property
    ''' <summary>
    ''' Returned exactly as the wrapped object holds it; the wrapper performs no lookup of the
    ''' value.
    ''' </summary>
    Public Property Kto() As String Implements belviMex.EtikettenConfig.Kto
        Get
            Return _realObject.Kto
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Kto = value
        End Set
    End Property
    ''' <summary>
    ''' Lagen and StckLage are separate Shorts. The wrapper derives no total from them, so 5 layers
    ''' of 12 pieces leaves no 60 anywhere in this class.
    ''' </summary>
    Public Property Lagen() As Short Implements belviMex.EtikettenConfig.Lagen
        Get
            Return _realObject.Lagen
        End Get
        Set(ByVal value As Short)
            _realObject.Lagen = value
        End Set
    End Property
    ''' <summary>
    ''' This Short is independent of the Mandant object given to PickPlatz; the wrapper passes only
    ''' that object, and whether the stored number is used there is up to the wrapped method.
    ''' </summary>
    Public Property Mandant() As Short Implements belviMex.EtikettenConfig.Mandant
        Get
            Return _realObject.Mandant
        End Get
        Set(ByVal value As Short)
            _realObject.Mandant = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded after HandleString without any uniqueness or format check in the wrapper.
    ''' </summary>
    Public Property Matchcode() As String Implements belviMex.EtikettenConfig.Matchcode
        Get
            Return _realObject.Matchcode
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.Matchcode = value
        End Set
    End Property
    Public Property MehrproduktionZulaessig() As Boolean Implements belviMex.EtikettenConfig.MehrproduktionZulaessig
        Get
            Return _realObject.MehrproduktionZulaessig
        End Get
        Set(ByVal value As Boolean)
            _realObject.MehrproduktionZulaessig = value
        End Set
    End Property
    ''' <summary>
    ''' Writing MengeartHandelseinheit does not set MengeArtHandelseinheitDefined in the wrapper. A
    ''' COM caller relying on the flag must write both, unless the wrapped setter sets it.
    ''' </summary>
    Public Property MengeartHandelseinheit() As Short Implements belviMex.EtikettenConfig.MengeartHandelseinheit
        Get
            Return _realObject.MengeartHandelseinheit
        End Get
        Set(ByVal value As Short)
            _realObject.MengeartHandelseinheit = value
        End Set
    End Property
    ''' <summary>
    ''' The flag is forwarded independently of the value it marks; the wrapper sets it without
    ''' touching MengeartHandelseinheit.
    ''' </summary>
    Public Property MengeArtHandelseinheitDefined() As Boolean Implements belviMex.EtikettenConfig.MengeArtHandelseinheitDefined
        Get
            Return _realObject.MengeArtHandelseinheitDefined
        End Get
        Set(ByVal value As Boolean)
            _realObject.MengeArtHandelseinheitDefined = value
        End Set
    End Property
    ''' <summary>
    ''' Same pairing as the Handelseinheit values: this Short and MengeArtVerbrauchereinheitDefined
    ''' are written separately.
    ''' </summary>
    Public Property MengeartVerbrauchereinheit() As Short Implements belviMex.EtikettenConfig.MengeartVerbrauchereinheit
        Get
            Return _realObject.MengeartVerbrauchereinheit
        End Get
        Set(ByVal value As Short)
            _realObject.MengeartVerbrauchereinheit = value
        End Set
    End Property
    Public Property MengeArtVerbrauchereinheitDefined() As Boolean Implements belviMex.EtikettenConfig.MengeArtVerbrauchereinheitDefined
        Get
            Return _realObject.MengeArtVerbrauchereinheitDefined
        End Get
        Set(ByVal value As Boolean)
            _realObject.MengeArtVerbrauchereinheitDefined = value
        End Set
    End Property
    ''' <summary>
    ''' The unit string and MengeBasisNKS are separate; changing the unit through the wrapper leaves
    ''' the count of decimal places untouched.
    ''' </summary>
    Public Property MengeBasisEinheit() As String Implements belviMex.EtikettenConfig.MengeBasisEinheit
        Get
            Return _realObject.MengeBasisEinheit
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MengeBasisEinheit = value
        End Set
    End Property
    ''' <summary>
    ''' NKS values are forwarded as Shorts without a range check, and the wrapper rounds no quantity
    ''' to them.
    ''' </summary>
    Public Property MengeBasisNKS() As Short Implements belviMex.EtikettenConfig.MengeBasisNKS
        Get
            Return _realObject.MengeBasisNKS
        End Get
        Set(ByVal value As Short)
            _realObject.MengeBasisNKS = value
        End Set
    End Property
    Public Property MengeLagerEinheit() As String Implements belviMex.EtikettenConfig.MengeLagerEinheit
        Get
            Return _realObject.MengeLagerEinheit
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MengeLagerEinheit = value
        End Set
    End Property
    Public Property MengeLagerNKS() As Short Implements belviMex.EtikettenConfig.MengeLagerNKS
        Get
            Return _realObject.MengeLagerNKS
        End Get
        Set(ByVal value As Short)
            _realObject.MengeLagerNKS = value
        End Set
    End Property
    ''' <summary>
    ''' 0 and negative factors are forwarded like any other Decimal; the wrapper performs no
    ''' conversion with this value itself.
    ''' </summary>
    Public Property MengeLagerUmrechnung() As Decimal Implements belviMex.EtikettenConfig.MengeLagerUmrechnung
        Get
            Return _realObject.MengeLagerUmrechnung
        End Get
        Set(ByVal value As Decimal)
            _realObject.MengeLagerUmrechnung = value
        End Set
    End Property
    Public Property MengeVKEinheit() As String Implements belviMex.EtikettenConfig.MengeVKEinheit
        Get
            Return _realObject.MengeVKEinheit
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MengeVKEinheit = value
        End Set
    End Property
    Public Property MengeVKNKS() As Short Implements belviMex.EtikettenConfig.MengeVKNKS
        Get
            Return _realObject.MengeVKNKS
        End Get
        Set(ByVal value As Short)
            _realObject.MengeVKNKS = value
        End Set
    End Property
    ''' <summary>
    ''' Like the Lager factor, forwarded unchanged; the wrapper does not derive it from
    ''' MengeBasisEinheit or MengeVKEinheit.
    ''' </summary>
    Public Property MengeVKUmrechnung() As Decimal Implements belviMex.EtikettenConfig.MengeVKUmrechnung
        Get
            Return _realObject.MengeVKUmrechnung
        End Get
        Set(ByVal value As Decimal)
            _realObject.MengeVKUmrechnung = value
        End Set
    End Property
    Public Property MengeVPEinheit() As String Implements belviMex.EtikettenConfig.MengeVPEinheit
        Get
            Return _realObject.MengeVPEinheit
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MengeVPEinheit = value
        End Set
    End Property
    Public Property MengeVPNKS() As Short Implements belviMex.EtikettenConfig.MengeVPNKS
        Get
            Return _realObject.MengeVPNKS
        End Get
        Set(ByVal value As Short)
            _realObject.MengeVPNKS = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded without reference to the VP unit or NKS, so the three VP properties can be set
    ''' through the wrapper in any order.
    ''' </summary>
    Public Property MengeVPUmrechnung() As Decimal Implements belviMex.EtikettenConfig.MengeVPUmrechnung
        Get
            Return _realObject.MengeVPUmrechnung
        End Get
        Set(ByVal value As Decimal)
            _realObject.MengeVPUmrechnung = value
        End Set
    End Property
    ''' <summary>
    ''' MHD and MHDmax are independent Integers; the wrapper forwards an MHD greater than MHDmax,
    ''' for example 400 with a maximum of 365.
    ''' </summary>
    Public Property MHD() As Integer Implements belviMex.EtikettenConfig.MHD
        Get
            Return _realObject.MHD
        End Get
        Set(ByVal value As Integer)
            _realObject.MHD = value
        End Set
    End Property
    ''' <summary>
    ''' Any Short is forwarded, including values such as 0 or 40; the wrapper does not limit it to a
    ''' calendar range.
    ''' </summary>
    Public Property MHDaufTagImMonat() As Short Implements belviMex.EtikettenConfig.MHDaufTagImMonat
        Get
            Return _realObject.MHDaufTagImMonat
        End Get
        Set(ByVal value As Short)
            _realObject.MHDaufTagImMonat = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded without range check, alongside MHDaufTagImMonat; the wrapper does not stop both
    ''' from being set at once.
    ''' </summary>
    Public Property MHDaufWochentag() As Short Implements belviMex.EtikettenConfig.MHDaufWochentag
        Get
            Return _realObject.MHDaufWochentag
        End Get
        Set(ByVal value As Short)
            _realObject.MHDaufWochentag = value
        End Set
    End Property
    ''' <summary>
    ''' Short setting forwarded unmapped; how each value is interpreted is not decided here.
    ''' </summary>
    Public Property MHDManuelleEingabe() As Short Implements belviMex.EtikettenConfig.MHDManuelleEingabe
        Get
            Return _realObject.MHDManuelleEingabe
        End Get
        Set(ByVal value As Short)
            _realObject.MHDManuelleEingabe = value
        End Set
    End Property
    ''' <summary>
    ''' Integer upper value returned as stored; the wrapper does not compare it with MHD on read.
    ''' </summary>
    Public Property MHDmax() As Integer Implements belviMex.EtikettenConfig.MHDmax
        Get
            Return _realObject.MHDmax
        End Get
        Set(ByVal value As Integer)
            _realObject.MHDmax = value
        End Set
    End Property
    ''' <summary>
    ''' The unit is kept apart from MHD and MHDmax, so changing it through the wrapper does not
    ''' rescale either number.
    ''' </summary>
    Public Property MHDME() As String Implements belviMex.EtikettenConfig.MHDME
        Get
            Return _realObject.MHDME
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MHDME = value
        End Set
    End Property
    Public Property MHDSonderregel() As String Implements belviMex.EtikettenConfig.MHDSonderregel
        Get
            Return _realObject.MHDSonderregel
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.MHDSonderregel = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded as a plain Short; no value is translated or refused by the wrapper.
    ''' </summary>
    Public Property Nachweispflicht() As Short Implements belviMex.EtikettenConfig.Nachweispflicht
        Get
            Return _realObject.Nachweispflicht
        End Get
        Set(ByVal value As Short)
            _realObject.Nachweispflicht = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded after HandleString; the wrapper neither checks nor reserves anything for the given
    ''' value.
    ''' </summary>
    Public Property NVENummernkreis() As String Implements belviMex.EtikettenConfig.NVENummernkreis
        Get
            Return _realObject.NVENummernkreis
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.NVENummernkreis = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded flag; the wrapper itself never blocks a quantity change based on it.
    ''' </summary>
    Public Property PaletteMengeIstAenderbar() As Boolean Implements belviMex.EtikettenConfig.PaletteMengeIstAenderbar
        Get
            Return _realObject.PaletteMengeIstAenderbar
        End Get
        Set(ByVal value As Boolean)
            _realObject.PaletteMengeIstAenderbar = value
        End Set
    End Property
    ''' <summary>
    ''' PalettenetikettAnzahl and PalettenetikettAnzahlVk are independent. 0 or negative counts are
    ''' passed on as given, and setting one leaves the other unchanged.
    ''' </summary>
    Public Property PalettenetikettAnzahl() As Integer Implements belviMex.EtikettenConfig.PalettenetikettAnzahl
        Get
            Return _realObject.PalettenetikettAnzahl
        End Get
        Set(ByVal value As Integer)
            _realObject.PalettenetikettAnzahl = value
        End Set
    End Property
    Public Property PalettenetikettAnzahlVk() As Integer Implements belviMex.EtikettenConfig.PalettenetikettAnzahlVk
        Get
            Return _realObject.PalettenetikettAnzahlVk
        End Get
        Set(ByVal value As Integer)
            _realObject.PalettenetikettAnzahlVk = value
        End Set
    End Property
    ''' <summary>
    ''' Printer and name for the main label and their Vk counterparts are four separate strings;
    ''' none falls back to another inside the wrapper.
    ''' </summary>
    Public Property PalettenetikettDrucker() As String Implements belviMex.EtikettenConfig.PalettenetikettDrucker
        Get
            Return _realObject.PalettenetikettDrucker
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PalettenetikettDrucker = value
        End Set
    End Property
    Public Property PalettenetikettDruckerVk() As String Implements belviMex.EtikettenConfig.PalettenetikettDruckerVk
        Get
            Return _realObject.PalettenetikettDruckerVk
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PalettenetikettDruckerVk = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded flag; the wrapper opens no dialog and only passes the value on.
    ''' </summary>
    Public Property PalettenetikettMitChargendialog() As Boolean Implements belviMex.EtikettenConfig.PalettenetikettMitChargendialog
        Get
            Return _realObject.PalettenetikettMitChargendialog
        End Get
        Set(ByVal value As Boolean)
            _realObject.PalettenetikettMitChargendialog = value
        End Set
    End Property
    Public Property PalettenetikettName() As String Implements belviMex.EtikettenConfig.PalettenetikettName
        Get
            Return _realObject.PalettenetikettName
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PalettenetikettName = value
        End Set
    End Property
    Public Property PalettenetikettNameVk() As String Implements belviMex.EtikettenConfig.PalettenetikettNameVk
        Get
            Return _realObject.PalettenetikettNameVk
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PalettenetikettNameVk = value
        End Set
    End Property
    ''' <summary>
    ''' VB binds Implements case-insensitively, so the different casing of this property name does
    ''' not matter. COM clients see the spelling declared on the interface.
    ''' </summary>
    Public Property VaterPalettenetikettDrucker As String Implements belviMex.EtikettenConfig.VaterPalettenEtikettDrucker
        Get
            ' Getter and setter both address VaterPalettenEtikettDrucker on the wrapped object, so
            ' only this property's own name differs in casing.
            Return _realObject.VaterPalettenEtikettDrucker
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.VaterPalettenEtikettDrucker = value
        End Set
    End Property
    Public Property VaterPalettenEtikettName As String Implements belviMex.EtikettenConfig.VaterPalettenEtikettName
        Get
            Return _realObject.VaterPalettenEtikettName
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.VaterPalettenEtikettName = value
        End Set
    End Property

    ''' <summary>
    ''' PickPlatzID is separate from the PickPlatz function; setting an id here does not call
    ''' PickPlatz, and PickPlatz does not go through this property in the wrapper.
    ''' </summary>
    Public Property PickPlatzID() As Integer Implements belviMex.EtikettenConfig.PickPlatzID
        Get
            Return _realObject.PickPlatzID
        End Get
        Set(ByVal value As Integer)
            _realObject.PickPlatzID = value
        End Set
    End Property
    ''' <summary>
    ''' Price forwarded as Decimal; the wrapper applies no rounding to currency places, so 1.2345 is
    ''' passed on as 1.2345.
    ''' </summary>
    Public Property PreisHandelseinheit1() As Decimal Implements belviMex.EtikettenConfig.PreisHandelseinheit1
        Get
            Return _realObject.PreisHandelseinheit1
        End Get
        Set(ByVal value As Decimal)
            _realObject.PreisHandelseinheit1 = value
        End Set
    End Property
    ''' <summary>
    ''' Count forwarded as Short; ProbenetikettBericht and ProbenetikettDrucker are not checked by
    ''' the wrapper when it is nonzero.
    ''' </summary>
    Public Property ProbenetikettAnzahl() As Short Implements belviMex.EtikettenConfig.ProbenetikettAnzahl
        Get
            Return _realObject.ProbenetikettAnzahl
        End Get
        Set(ByVal value As Short)
            _realObject.ProbenetikettAnzahl = value
        End Set
    End Property
    Public Property ProbenetikettBericht() As String Implements belviMex.EtikettenConfig.ProbenetikettBericht
        Get
            Return _realObject.ProbenetikettBericht
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ProbenetikettBericht = value
        End Set
    End Property
    Public Property ProbenetikettDrucker() As String Implements belviMex.EtikettenConfig.ProbenetikettDrucker
        Get
            Return _realObject.ProbenetikettDrucker
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ProbenetikettDrucker = value
        End Set
    End Property
    Public Property StckLage() As Short Implements belviMex.EtikettenConfig.StckLage
        Get
            Return _realObject.StckLage
        End Get
        Set(ByVal value As Short)
            _realObject.StckLage = value
        End Set
    End Property
    ''' <summary>
    ''' Conversion factor forwarded exactly; the wrapper recomputes no Handelseinheit quantity or
    ''' price from it.
    ''' </summary>
    Public Property UmrechnungHandelseinheit() As Decimal Implements belviMex.EtikettenConfig.UmrechnungHandelseinheit
        Get
            Return _realObject.UmrechnungHandelseinheit
        End Get
        Set(ByVal value As Decimal)
            _realObject.UmrechnungHandelseinheit = value
        End Set
    End Property
    ''' <summary>
    ''' Forwarded independently of UmrechnungHandelseinheit and UmrechnungVerbrauchereinheit; the
    ''' wrapper derives none of the three from another.
    ''' </summary>
    Public Property UmrechnungPaletteVerbraucherVP() As Decimal Implements belviMex.EtikettenConfig.UmrechnungPaletteVerbraucherVP
        Get
            Return _realObject.UmrechnungPaletteVerbraucherVP
        End Get
        Set(ByVal value As Decimal)
            _realObject.UmrechnungPaletteVerbraucherVP = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other conversion factors, this one is exposed as Double, not Decimal. Values such
    ''' as 0.1 are not exact in binary floating point, so callers comparing or summing it can see
    ''' rounding differences.
    ''' </summary>
    Public Property UmrechnungVerbrauchereinheit() As Double Implements belviMex.EtikettenConfig.UmrechnungVerbrauchereinheit
        Get
            Return _realObject.UmrechnungVerbrauchereinheit
        End Get
        Set(ByVal value As Double)
            _realObject.UmrechnungVerbrauchereinheit = value
        End Set
    End Property
    ''' <summary>
    ''' Unit string kept apart from UmrechnungVerbrauchereinheit; changing the unit through the
    ''' wrapper leaves the factor as it was.
    ''' </summary>
    Public Property VerbraucherEinheitME() As String Implements belviMex.EtikettenConfig.VerbraucherEinheitME
        Get
            Return _realObject.VerbraucherEinheitME
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.VerbraucherEinheitME = value
        End Set
    End Property
    ''' <summary>
    ''' The four Verweildauer values are separate Integers. The wrapper checks no ordering between
    ''' them, so Endverbraucher may exceed Hersteller.
    ''' </summary>
    Public Property VerweildauerEndverbraucher() As Integer Implements belviMex.EtikettenConfig.VerweildauerEndverbraucher
        Get
            Return _realObject.VerweildauerEndverbraucher
        End Get
        Set(ByVal value As Integer)
            _realObject.VerweildauerEndverbraucher = value
        End Set
    End Property
    Public Property VerweildauerHersteller() As Integer Implements belviMex.EtikettenConfig.VerweildauerHersteller
        Get
            Return _realObject.VerweildauerHersteller
        End Get
        Set(ByVal value As Integer)
            _realObject.VerweildauerHersteller = value
        End Set
    End Property
    Public Property VerweildauerVerkaufsstelle() As Integer Implements belviMex.EtikettenConfig.VerweildauerVerkaufsstelle
        Get
            Return _realObject.VerweildauerVerkaufsstelle
        End Get
        Set(ByVal value As Integer)
            _realObject.VerweildauerVerkaufsstelle = value
        End Set
    End Property
    ''' <summary>
    ''' Like the other three, forwarded with no bound; a negative duration reaches the wrapped
    ''' object unchanged.
    ''' </summary>
    Public Property VerweildauerZentrallager() As Integer Implements belviMex.EtikettenConfig.VerweildauerZentrallager
        Get
            Return _realObject.VerweildauerZentrallager
        End Get
        Set(ByVal value As Integer)
            _realObject.VerweildauerZentrallager = value
        End Set
    End Property
    ''' <summary>
    ''' Not derived from MengeVPUmrechnung and MengeVKUmrechnung here. With VP 6 and VK 2 the
    ''' wrapper does not compute 3; it passes on only what is written.
    ''' </summary>
    Public Property VPVKUmrechnung() As Decimal Implements belviMex.EtikettenConfig.VPVKUmrechnung
        Get
            Return _realObject.VPVKUmrechnung
        End Get
        Set(ByVal value As Decimal)
            _realObject.VPVKUmrechnung = value
        End Set
    End Property
    ''' <summary>
    ''' The wrapper never sets this flag itself. Writing the Menge and Umrechnung properties through
    ''' this class only forwards the values, and whether the flag changes is up to the wrapped
    ''' object.
    ''' </summary>
    Public Property MengenDirty() As Boolean Implements belviMex.EtikettenConfig.MengenDirty
        Get
            ' Read from the wrapped object on each access; the setter below is the only way this
            ' wrapper changes the flag.
            Return _realObject.MengenDirty
        End Get
        Set(ByVal value As Boolean)
            ' A COM client can set or clear the flag directly; writing False does not undo any
            ' quantity values written earlier.
            _realObject.MengenDirty = value
        End Set
    End Property
    Public Property LageHoehe() As Decimal Implements belviMex.EtikettenConfig.LageHoehe
        Get
            ' Height forwarded as Decimal; the wrapper does not multiply it by Lagen or derive any
            ' total height.
            Return _realObject.LageHoehe
        End Get
        Set(ByVal value As Decimal)
            _realObject.LageHoehe = value
        End Set
    End Property
    ''' <summary>
    ''' Load carrier as seen by COM. The getter builds a new interop wrapper on every read, so two
    ''' reads never return the same object reference even when they wrap the same carrier.
    ''' </summary>
    Public Property oLadungstraeger() As lorroNix.jallaRexPos Implements belviMex.EtikettenConfig.oLadungstraeger
        Get
            ' No carrier assigned is reported to COM as Nothing instead of an empty wrapper.
            If (_realObject.Ladungstraeger Is Nothing) Then
                Return Nothing
            End If
            ' The stored ILadungstraeger must be the concrete Paletten.Ladungstraeger class. Any
            ' other implementation makes this DirectCast throw InvalidCastException.
            Return New OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexPos(DirectCast(_realObject.Ladungstraeger, OfficeLine.Wawi.RENROZO.Paletten.Ladungstraeger))
        End Get
        Set(ByVal value As lorroNix.jallaRexPos)
            ' The value must be a non-Nothing instance of the interop jallaRexPos
            ' class. For Nothing the cast succeeds but GetRealObject throws, and for another
            ' implementation the cast itself throws.
            _realObject.Ladungstraeger = DirectCast(DirectCast(value, OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexPos).GetRealObject, OfficeLine.Integration.Paletten.ILadungstraeger)
        End Set
    End Property
    ''' <summary>
    ''' Read-only collection of layer separators. Each read wraps the current collection in a new
    ''' interop object.
    ''' </summary>
    Public ReadOnly Property colLagentrenner() As lorroNix.jallaRexCol Implements belviMex.EtikettenConfig.colLagentrenner
        Get
            ' A missing collection is returned as Nothing, so COM callers must test for it before
            ' enumerating.
            If (_realObject.Lagentrenner Is Nothing) Then
                Return Nothing
            End If
            ' The stored collection must be a Paletten.LadungstraegerCollection, otherwise
            ' DirectCast throws InvalidCastException.
            Return New OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexCol(DirectCast(_realObject.Lagentrenner, OfficeLine.Wawi.RENROZO.Paletten.LadungstraegerCollection))
        End Get
    End Property

    ''' <summary>
    ''' Exposed to COM as Short although the stored value is converted on the way out.
    ''' </summary>
    Public Property ChargenProbeJePalette As Short Implements belviMex.EtikettenConfig.ChargenProbeJePalette
        Get
            ' CShort narrows the stored value. A value outside -32768 to 32767 cannot be
            ' represented as Short, so the conversion fails instead of returning a truncated
            ' number.
            Return CShort(_realObject.ChargenProbeJePalette)
        End Get
        Set(value As Short)
            ' The Short from COM widens implicitly on the way in, so this direction cannot
            ' overflow.
            _realObject.ChargenProbeJePalette = value
        End Set
    End Property

    ''' <summary>
    ''' String companion of ChargenProbeJePalette; both are forwarded independently and the wrapper
    ''' does not check that they fit together.
    ''' </summary>
    Public Property ChargenProbeJePaletteWdhTyp As String Implements belviMex.EtikettenConfig.ChargenProbeJePaletteWdhTyp
        Get
            Return _realObject.ChargenProbeJePaletteWdhTyp
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.ChargenProbeJePaletteWdhTyp = value
        End Set
    End Property

    ''' <summary>
    ''' Flag forwarded directly; no other Chargenwechsel property is changed by the wrapper when it
    ''' is set.
    ''' </summary>
    Public Property ChargenwechselWEFortsetzen As Boolean Implements belviMex.EtikettenConfig.ChargenwechselWEFortsetzen
        Get
            Return _realObject.ChargenwechselWEFortsetzen
        End Get
        Set(value As Boolean)
            _realObject.ChargenwechselWEFortsetzen = value
        End Set
    End Property

    ''' <summary>
    ''' Passed on as given; the wrapper releases nothing itself when the flag is True.
    ''' </summary>
    Public Property ChargeSofortFreigeben As Boolean Implements belviMex.EtikettenConfig.ChargeSofortFreigeben
        Get
            Return _realObject.ChargeSofortFreigeben
        End Get
        Set(value As Boolean)
            _realObject.ChargeSofortFreigeben = value
        End Set
    End Property

    ''' <summary>
    ''' Same Short narrowing as ChargenProbeJePalette. COM clients can only read modes that fit into
    ''' Short.
    ''' </summary>
    Public Property DruckModusAnalysezertifikat As Short Implements belviMex.EtikettenConfig.DruckModusAnalysezertifikat
        Get
            ' Fails for stored values outside the Short range instead of wrapping around.
            Return CShort(_realObject.DruckModusAnalysezertifikat)
        End Get
        Set(value As Short)
            ' Any Short written here lies in -32768 to 32767, so it reads back without failing,
            ' for example 5 stays 5, unless the wrapped object changes the value in between.
            _realObject.DruckModusAnalysezertifikat = value
        End Set
    End Property

    ''' <summary>
    ''' Flag forwarded directly; the wrapper performs no quantity split itself.
    ''' </summary>
    Public Property IstMengenAufteilungManuell As Boolean Implements belviMex.EtikettenConfig.IstMengenAufteilungManuell
        Get
            Return _realObject.IstMengenAufteilungManuell
        End Get
        Set(value As Boolean)
            _realObject.IstMengenAufteilungManuell = value
        End Set
    End Property

    ''' <summary>
    ''' Date is a value type, so this getter never returns Nothing; an unset value comes back as
    ''' whatever the wrapped object holds.
    ''' </summary>
    Public Property MHDVorlageDatum As Date Implements belviMex.EtikettenConfig.MHDVorlageDatum
        Get
            Return _realObject.MHDVorlageDatum
        End Get
        Set(value As Date)
            _realObject.MHDVorlageDatum = value
        End Set
    End Property

    ''' <summary>
    ''' The EK and VK flags are independent; setting one through the wrapper leaves the other
    ''' unchanged.
    ''' </summary>
    Public Property MitChargenAnalysenEK As Boolean Implements belviMex.EtikettenConfig.MitChargenAnalysenEK
        Get
            Return _realObject.MitChargenAnalysenEK
        End Get
        Set(value As Boolean)
            _realObject.MitChargenAnalysenEK = value
        End Set
    End Property

    Public Property MitChargenAnalysenVK As Boolean Implements belviMex.EtikettenConfig.MitChargenAnalysenVK
        Get
            Return _realObject.MitChargenAnalysenVK
        End Get
        Set(value As Boolean)
            _realObject.MitChargenAnalysenVK = value
        End Set
    End Property

    ''' <summary>
    ''' Setting MitQSPruefung through the wrapper neither fills nor clears QSPruefungSperrgrund; the
    ''' two are forwarded on their own.
    ''' </summary>
    Public Property MitQSPruefung As Boolean Implements belviMex.EtikettenConfig.MitQSPruefung
        Get
            Return _realObject.MitQSPruefung
        End Get
        Set(value As Boolean)
            _realObject.MitQSPruefung = value
        End Set
    End Property

    ''' <summary>
    ''' The 2-suffixed count, printer and name form a second set kept apart from
    ''' PalettenetikettAnzahl, PalettenetikettDrucker and PalettenetikettName; writing one set
    ''' leaves the other unchanged.
    ''' </summary>
    Public Property PalettenetikettAnzahl2 As Integer Implements belviMex.EtikettenConfig.PalettenetikettAnzahl2
        Get
            Return _realObject.PalettenetikettAnzahl2
        End Get
        Set(value As Integer)
            _realObject.PalettenetikettAnzahl2 = value
        End Set
    End Property

    Public Property PalettenetikettDrucker2 As String Implements belviMex.EtikettenConfig.PalettenetikettDrucker2
        Get
            Return _realObject.PalettenetikettDrucker2
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PalettenetikettDrucker2 = value
        End Set
    End Property

    Public Property PalettenetikettName2 As String Implements belviMex.EtikettenConfig.PalettenetikettName2
        Get
            Return _realObject.PalettenetikettName2
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PalettenetikettName2 = value
        End Set
    End Property

    ''' <summary>
    ''' Same Short narrowing as ChargenProbeJePalette. A stored value outside -32768 to 32767 makes
    ''' the getter fail.
    ''' </summary>
    Public Property PAO As Short Implements belviMex.EtikettenConfig.PAO
        Get
            ' For example a stored 40000 makes this read fail instead of returning -25536, while a
            ' stored 120 returns 120.
            Return CShort(_realObject.PAO)
        End Get
        Set(value As Short)
            _realObject.PAO = value
        End Set
    End Property

    Public Property PAOHinweis As String Implements belviMex.EtikettenConfig.PAOHinweis
        Get
            Return _realObject.PAOHinweis
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PAOHinweis = value
        End Set
    End Property

    ''' <summary>
    ''' Unit kept apart from PAO, so changing it through the wrapper does not rescale the number.
    ''' </summary>
    Public Property PAOME As String Implements belviMex.EtikettenConfig.PAOME
        Get
            Return _realObject.PAOME
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.PAOME = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded after HandleString whether or not MitQSPruefung is set.
    ''' </summary>
    Public Property QSPruefungSperrgrund As String Implements belviMex.EtikettenConfig.QSPruefungSperrgrund
        Get
            Return _realObject.QSPruefungSperrgrund
        End Get
        Set(value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.QSPruefungSperrgrund = value
        End Set
    End Property

    ''' <summary>
    ''' Short mode forwarded unmapped; the wrapper changes none of the four Verweildauer values when
    ''' it is written.
    ''' </summary>
    Public Property VerweildauerModus As Short Implements belviMex.EtikettenConfig.VerweildauerModus
        Get
            Return _realObject.VerweildauerModus
        End Get
        Set(value As Short)
            _realObject.VerweildauerModus = value
        End Set
    End Property

    ''' <summary>
    ''' Turning the flag off through the wrapper keeps VaterPalettenEtikettAnzahl, name, printer and
    ''' Kz as they were; the wrapper clears nothing.
    ''' </summary>
    Public Property MitVaterPalettenEtikett As Boolean Implements belviMex.EtikettenConfig.MitVaterPalettenEtikett
        Get
            Return _realObject.MitVaterPalettenEtikett
        End Get
        Set(value As Boolean)
            _realObject.MitVaterPalettenEtikett = value
        End Set
    End Property

    ''' <summary>
    ''' Count forwarded as Integer; 0 and negative values are not rejected here.
    ''' </summary>
    Public Property VaterPalettenEtikettAnzahl As Integer Implements belviMex.EtikettenConfig.VaterPalettenEtikettAnzahl
        Get
            Return _realObject.VaterPalettenEtikettAnzahl
        End Get
        Set(value As Integer)
            _realObject.VaterPalettenEtikettAnzahl = value
        End Set
    End Property

    Public Property VaterPalettenEtikettLadungstraegerKz As String Implements belviMex.EtikettenConfig.VaterPalettenEtikettLadungstraegerKz
        Get
            Return _realObject.VaterPalettenEtikettLadungstraegerKz
        End Get
        Set(value As String)
            ' This string setter applies the same HandleString step used by the other string
            ' setters.
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)
            _realObject.VaterPalettenEtikettLadungstraegerKz = value
        End Set
    End Property

    ''' <summary>
    ''' Flag forwarded directly; the wrapper shows no preview itself.
    ''' </summary>
    Public Property VaterPalettenEtikettMitVorschau As Boolean Implements belviMex.EtikettenConfig.VaterPalettenEtikettMitVorschau
        Get
            Return _realObject.VaterPalettenEtikettMitVorschau
        End Get
        Set(value As Boolean)
            _realObject.VaterPalettenEtikettMitVorschau = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new COM wrapper around whatever the wrapped Clone produces. The clone and the
    ''' original then have separate wrappers, so later writes to one do not go through the other
    ''' wrapper.
    ''' </summary>
    Public Function Clone() As belviMex.EtikettenConfig Implements belviMex.EtikettenConfig.Clone
        ' The wrapped Clone result goes through the wrapping constructor, so the caller gets a
        ' fresh COM object; whether nested values such as the Ladungstraeger are shared with the
        ' original depends on the wrapped Clone.
        Return New EtikettenConfig(_realObject.Clone)
    End Function
    ''' <summary>
    ''' Compares configurations, not wrapper identity. Two distinct wrappers around equal
    ''' configurations compare equal because the comparison is delegated to the wrapped objects.
    ''' </summary>
    Public Function Equals(ByVal config As belviMex.EtikettenConfig) As Boolean Implements belviMex.EtikettenConfig.Equals
        ' The argument must be this interop EtikettenConfig class. Another implementation of the
        ' interface throws InvalidCastException, and Nothing passes the cast but fails on
        ' GetRealObject.
        Return _realObject.Equals(DirectCast(config, Interop.EtikettenConfig).GetRealObject)
    End Function

End Class
End Namespace
