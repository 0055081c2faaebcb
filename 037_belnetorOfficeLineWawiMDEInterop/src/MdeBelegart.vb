' Exposes one MDE document type (Belegart) to COM clients as a read-only set of properties, each
' forwarding to a member of a wrapped .NET object. COM activation goes through the parameterless
' constructor, which creates its own wrapped object. MdeBelegarten.goMdeBelegArt instead wraps the
' object returned by a lookup by client and document key. No property caches or changes anything,
' so every read reflects the wrapped object's state at that moment. Most properties are bound to
' the COM interface through Implements. A few are public without it, so COM clients cannot reach
' them through the default interface, and only .NET code can.
Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools
Imports belteBex

<ProgId("belteBex.MdeBelegart"), ComDefaultInterface(GetType(belteBex._MdeBelegart)), Guid("aa93af17-c157-4cd8-9224-284f69b8e4f4"), ClassInterface(ClassInterfaceType.None)> _
Public Class MdeBelegart
  Implements belteBex.MdeBelegart

  ''' <summary>
  ''' Every property reads through this field. If the second constructor is given Nothing, each
  ''' property access throws NullReferenceException.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegart
	''' <summary>
	''' Create a new MDE.Interop.MdeBelegArt COM object 
	''' </summary>
	Public Sub New()
		MyBase.New()
		' Gives COM-created instances a wrapped object of their own, so property reads do not fail
		' on a null reference.
		_realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegart
	End Sub

  ''' <summary>
  ''' MdeBelegarten.goMdeBelegArt uses this constructor to wrap the object its key lookup returns.
  ''' </summary>
  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegart)
		MyBase.New()
    _realObject = realObject
	End Sub

  ''' <summary>
  ''' Lets .NET callers reach the wrapped object, for example to read settings that have no COM
  ''' property here.
  ''' </summary>
  Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegart
    Return _realObject
  End Function

  ''' <summary>
  ''' Returns the wrapped MengeArt typed as the COM enum MDE_MENGEART. For a key,
  ''' MdeBelegarten.glMdeBelegartMengeArt returns its value as a plain Short instead.
  ''' </summary>
  Public ReadOnly Property lMengeArt() As belteBex.MDE_MENGEART Implements belteBex._MdeBelegart.lMengeArt
    Get
		Return Me._realObject.MengeArt
    End Get
  End Property

  Public ReadOnly Property sKennzeichen() As String Implements belteBex._MdeBelegart.sKennzeichen
    Get
      Return Me._realObject.Kennzeichen
    End Get
  End Property

  Public ReadOnly Property sBezeichnung() As String Implements belteBex._MdeBelegart.sBezeichnung
    Get
      Return Me._realObject.Bezeichnung
    End Get
  End Property

  ''' <summary>
  ''' The b-prefixed properties from here on mostly return one Boolean each from the wrapped object.
  ''' None of them depends on another in this class, so they can be read in any order.
  ''' </summary>
  Public ReadOnly Property bIstVKBeleg() As Boolean Implements belteBex._MdeBelegart.bIstVKBeleg
    Get
      Return Me._realObject.IstVKBeleg
    End Get
  End Property

  Public ReadOnly Property bIstEKBeleg() As Boolean Implements belteBex._MdeBelegart.bIstEKBeleg
    Get
      Return Me._realObject.IstEKBeleg
    End Get
  End Property

  Public ReadOnly Property bIstBestellDispo() As Boolean Implements belteBex._MdeBelegart.bIstBestellDispo
    Get
      Return Me._realObject.IstBestellDispo
    End Get
  End Property

  Public ReadOnly Property bIstLagerbewegung() As Boolean Implements belteBex._MdeBelegart.bIstLagerbewegung
    Get
      Return Me._realObject.IstLagerbewegung
    End Get
  End Property

  Public ReadOnly Property bIstInventur() As Boolean Implements belteBex._MdeBelegart.bIstInventur
    Get
      Return Me._realObject.IstInventur
    End Get
  End Property

  Public ReadOnly Property bIstPPS() As Boolean Implements belteBex._MdeBelegart.bIstPPS
    Get
      Return Me._realObject.IstPPS
    End Get
  End Property

  Public ReadOnly Property bIstPpsZeiterfassung() As Boolean Implements belteBex._MdeBelegart.bIstPpsZeiterfassung
    Get
      Return Me._realObject.IstPpsZeiterfassung
    End Get
  End Property

  Public ReadOnly Property bAktiv() As Boolean Implements belteBex._MdeBelegart.bAktiv
    Get
      Return Me._realObject.Aktiv
    End Get
  End Property

  Public ReadOnly Property sReferenzfeld() As String Implements belteBex._MdeBelegart.sReferenzfeld
		Get
			Return Me._realObject.Referenzfeld
		End Get
	End Property

	Public ReadOnly Property sStandardtext() As String Implements belteBex._MdeBelegart.sStandardtext
		Get
			Return Me._realObject.Standardtext
		End Get
	End Property

  Public ReadOnly Property bIstMultibeleg() As Boolean Implements belteBex._MdeBelegart.bIstMultibeleg
    Get
      Return Me._realObject.IstMultibeleg
    End Get
  End Property

  Public ReadOnly Property bIstOhneEmpfaenger() As Boolean Implements belteBex._MdeBelegart.bIstOhneEmpfaenger
    Get
      Return Me._realObject.IstOhneEmpfaenger
    End Get
  End Property

  Public ReadOnly Property bMitNachweispflicht() As Boolean Implements belteBex._MdeBelegart.bMitNachweispflicht
    Get
      Return Me._realObject.MitNachweispflicht
    End Get
  End Property

  Public ReadOnly Property bIstLagerumbuchung() As Boolean Implements belteBex._MdeBelegart.bIstLagerumbuchung
    Get
      Return Me._realObject.IstLagerumbuchung
    End Get
  End Property

	''' <summary>
	''' Passes the wrapped BestandsWirkung to COM clients as a Short.
	''' </summary>
	Public ReadOnly Property nBestandsWirkung() As Short Implements belteBex._MdeBelegart.nBestandsWirkung
		Get
			Return Me._realObject.BestandsWirkung
		End Get
	End Property

	Public ReadOnly Property sStandardBelegartKennzeichen() As String Implements belteBex._MdeBelegart.sStandardBelegartKennzeichen
		Get
			Return Me._realObject.StandardBelegartKennzeichen
		End Get
	End Property

	Public ReadOnly Property sStandardBelegartBezeichnung() As String Implements belteBex._MdeBelegart.sStandardBelegartBezeichnung
		Get
			Return Me._realObject.StandardBelegartBezeichnung
		End Get
	End Property

	Public ReadOnly Property bIstSammelbeleg() As Boolean Implements belteBex._MdeBelegart.bIstSammelbeleg
		Get
			Return Me._realObject.IstSammelbeleg
		End Get
	End Property

	Public ReadOnly Property bIstAutoverarbeiten() As Boolean Implements belteBex._MdeBelegart.bIstAutoverarbeiten
		Get
			Return Me._realObject.IstAutoverarbeiten
		End Get
	End Property

  ''' <summary>
  ''' COM clients receive this value typed as String, so they must compare it as text.
  ''' </summary>
  Public ReadOnly Property bMitTransporteinheit() As String Implements belteBex._MdeBelegart.bMitTransporteinheit
    Get
      Return Me._realObject.bMitTransporteinheit
    End Get
  End Property

	Public ReadOnly Property lMaxAnzahlPositionen() As Integer Implements belteBex._MdeBelegart.lMaxAnzahlPositionen
		Get
			Return _realObject.MaxAnzahlPositionen
		End Get
	End Property

  ''' <summary>
  ''' Typed as the COM enum MdeMengePalettenAenderbarModus.
  ''' MdeBelegarten.glMdeBelegartMengePalettenAenderbarModus returns the same enum type for a key.
  ''' </summary>
  Public ReadOnly Property lMengePalettenAenderbarModus() As belteBex.MdeMengePalettenAenderbarModus Implements belteBex._MdeBelegart.lMengePalettenAenderbarModus
    Get
      Return Me._realObject.MengePalettenAenderbarModus
    End Get
  End Property

	Public ReadOnly Property bIstDruckQuellPalettenetikett() As Boolean Implements belteBex._MdeBelegart.bIstDruckQuellPalettenetikett
		Get
			Return Me._realObject.IstDruckQuellPalettenetikett
		End Get
	End Property

	Public ReadOnly Property bIstDruckZielPalettenetikett() As Boolean Implements belteBex._MdeBelegart.bIstDruckZielPalettenetikett
		Get
			Return Me._realObject.IstDruckZielPalettenetikett
		End Get
	End Property

	Public ReadOnly Property bIstDruckPalettenProtokoll() As Boolean Implements belteBex._MdeBelegart.bIstDruckPalettenProtokoll
		Get
			Return Me._realObject.IstDruckPalettenProtokoll
		End Get
	End Property

	Public ReadOnly Property bIstSonderBeleg() As Boolean Implements belteBex._MdeBelegart.bIstSonderBeleg
		Get
			Return Me._realObject.IstSonderBeleg
		End Get
	End Property

	Public ReadOnly Property bIstKommissionierung() As Boolean Implements belteBex._MdeBelegart.bIstKommissionierung
		Get
			Return Me._realObject.IstKommissionierung
		End Get
	End Property

  Public ReadOnly Property bIstPpsRueckmeldung() As Boolean Implements belteBex._MdeBelegart.bIstPpsRueckmeldung
    Get
      Return Me._realObject.IstPpsRueckmeldung
    End Get
  End Property

	Public ReadOnly Property bIstNeuePaletteAnlegenZulaessig() As Boolean Implements belteBex._MdeBelegart.bIstNeuePaletteAnlegenZulaessig
		Get
			Return Me._realObject.IstNeuePaletteAnlegenZulaessig
		End Get
	End Property

  Public ReadOnly Property bIstSollBeleg() As Boolean Implements belteBex._MdeBelegart.bIstSollBeleg
    Get
      Return Me._realObject.IstSollBeleg
    End Get
  End Property

  ''' <summary>
  ''' This property has no Implements clause, so .NET code can reach it but COM clients cannot
  ''' through the default interface. It is True for every SollbelegSperrModus except Sperren: a type
  ''' whose mode is Sperren gives False, and any other mode gives True.
  ''' </summary>
  Public ReadOnly Property bIstSollbelegNichtSperren() As Boolean
    Get
      Return Me._realObject.SollbelegSperrModus <> SollbelegSperrModus.Sperren
    End Get
  End Property

  ''' <summary>
  ''' Eine Standardeigenschaft, die festlegt, ob ein Beleg fortgesetzt werden darf oder nicht, wurde nicht im MDE hinzugefügt
  ''' </summary>
  Public ReadOnly Property lZielbelegFortsetzenModus() As belteBex.MdeZielbelegFortsetzenModus Implements belteBex._MdeBelegart.lZielbelegFortsetzenModus
    Get
      Return Me._realObject.ZielbelegFortsetzenModus
    End Get
  End Property

  ''' <summary>
  ''' Eine Standardeigenschaft, die festlegt, ob ein Beleg online kommissioniert werden soll oder nicht, wurde nicht im MDE hinzugefügt
  ''' </summary>
  Public ReadOnly Property lOnlineKommissionierungModus() As belteBex.MdeOnlineKommissionierungModus Implements belteBex._MdeBelegart.lOnlineKommissionierungModus
    Get
      Return Me._realObject.OnlineKommissionierungModus
    End Get
  End Property

  ''' <summary>
  ''' Forwarded unchanged from the wrapped object. MdeBelegarten.gbMdeBelegartMitPositionsReferenzen
  ''' gives a keyed lookup of the same name.
  ''' </summary>
  Public ReadOnly Property bMitPositionsReferenzen() As Boolean Implements belteBex._MdeBelegart.bMitPositionsReferenzen
    Get
      Return Me._realObject.MitPositionsReferenzen
    End Get
  End Property

  Public ReadOnly Property bIstPalettenLagerplatzAktualisieren() As Boolean Implements belteBex._MdeBelegart.bIstPalettenLagerplatzAktualisieren
    Get
      Return Me._realObject.IstPalettenLagerplatzAktualisieren
    End Get
  End Property

  Public ReadOnly Property bIstVerteiltePalettenZusammenfassen() As Boolean Implements belteBex._MdeBelegart.bIstVerteiltePalettenZusammenfassen
    Get
      Return Me._realObject.IstVerteiltePalettenZusammenfassen
    End Get
  End Property

  Public ReadOnly Property bIstSeriennummernInPalettenEinfuegen() As Boolean Implements belteBex._MdeBelegart.bIstSeriennummernInPalettenEinfuegen
    Get
      Return Me._realObject.IstSeriennummernInPalettenEinfuegen
    End Get
  End Property

  Public ReadOnly Property bMitUserFields() As Boolean Implements belteBex._MdeBelegart.bMitUserFields
    Get
      Return Me._realObject.MitUserFields
    End Get
  End Property

  Public ReadOnly Property bIstPpsVerladungVK() As Boolean Implements belteBex._MdeBelegart.bIstPpsVerladungVK
    Get
      Return Me._realObject.IstPpsVerladungVK
    End Get
  End Property

	Public ReadOnly Property bIstVerarbeitungNoOperation() As Boolean Implements belteBex._MdeBelegart.bIstVerarbeitungNoOperation
		Get
			Return Me._realObject.IstVerarbeitungNoOperation
		End Get
	End Property

	''' <summary>
	''' Public without Implements, so it is not on the COM interface. COM clients reach the same
	''' setting through MdeBelegarten.gsMdeFolgeBelegart.
	''' </summary>
	Public ReadOnly Property sMdeFolgeBelegart() As String
		Get
			Return Me._realObject.MdeFolgeBelegart
		End Get
	End Property

  ''' <summary>
  ''' Also not bound to the COM interface. It returns the ToString text of the wrapped
  ''' MdePruefModePalInBest, while MdeBelegarten.glMdePruefModePalInBest returns an Integer for a
  ''' key, so code that compares the two must convert one side.
  ''' </summary>
  Public ReadOnly Property lMdePruefModePalInBest() As String
    Get
      Return Me._realObject.MdePruefModePalInBest.ToString
    End Get
  End Property

  Public ReadOnly Property lExportDefinitionId() As Integer Implements belteBex._MdeBelegart.lExportDefinitionId
    Get
      ' Forwarded from the wrapped member named ExportDefinitioId and returned as an Integer ID.
      Return Me._realObject.ExportDefinitioId
    End Get
  End Property

	Public ReadOnly Property nMitSollchargen() As Short Implements belteBex._MdeBelegart.nMitSollchargen
		Get
			' Carries the wrapped SollChargenModus as a Short. Clients therefore get the mode's
			' numeric value under this n-prefixed name.
			Return Me._realObject.SollChargenModus
		End Get
	End Property

  ''' <summary>
  ''' Typed as the COM enum MDE_MODES_PAL_IN_PAL_WIRKUNG. MdeBelegarten.gnMdeBelegartPalInPalWirkung
  ''' returns the same enum type for a key.
  ''' </summary>
  Public ReadOnly Property nPalInPalWirkung() As belteBex.MDE_MODES_PAL_IN_PAL_WIRKUNG Implements belteBex._MdeBelegart.nPalInPalWirkung
    Get
      Return Me._realObject.PalInPalWirkung
    End Get
  End Property

  Public ReadOnly Property sCommand() As String Implements belteBex._MdeBelegart.sCommand
    Get
      Return Me._realObject.Command
    End Get
  End Property

  Public ReadOnly Property bMitPalettenSplit() As Boolean Implements belteBex._MdeBelegart.bMitPalettenSplit
    Get
      Return Me._realObject.MitPalettenSplit
    End Get
  End Property

  Public ReadOnly Property lDefaultZiellagerplatzID() As Integer Implements belteBex._MdeBelegart.lDefaultZiellagerplatzID
    Get
      ' Forwarded as an Integer ID of the default target storage place. This class does not check
      ' it or replace it with a fallback.
      Return Me._realObject.DefaultZiellagerplatzID
    End Get
  End Property

  ''' <summary>
  ''' Returned typed as the COM enum MdeOnlineProduktionModus, which is separate from the
  ''' online-picking mode above.
  ''' </summary>
  Public ReadOnly Property lOnlineProduktionModus() As belteBex.MdeOnlineProduktionModus Implements belteBex._MdeBelegart.lOnlineProduktionModus
    Get
      Return Me._realObject.OnlineProduktionModus
    End Get
  End Property

#Region "Eigenschaften für die mehrstufige Stückliste"
  ''' <summary>
  ''' PSL, HSL and RL each have their own property, but all three share the enum
  ''' MdeStuecklistenModes, so clients can compare them against one set of values.
  ''' </summary>
  Public ReadOnly Property lStuecklistenModusPSL() As belteBex.MdeStuecklistenModes Implements belteBex._MdeBelegart.lStuecklistenModusPSL
    Get
      Return Me._realObject.StuecklistenModusPSL
    End Get
  End Property

  Public ReadOnly Property lStuecklistenModusHSL() As belteBex.MdeStuecklistenModes Implements belteBex._MdeBelegart.lStuecklistenModusHSL
    Get
      Return Me._realObject.StuecklistenModusHSL
    End Get
  End Property

  Public ReadOnly Property lStuecklistenModusRL() As belteBex.MdeStuecklistenModes Implements belteBex._MdeBelegart.lStuecklistenModusRL
    Get
      Return Me._realObject.StuecklistenModusRL
    End Get
  End Property
#End Region

  Public ReadOnly Property bIstVersandVK() As Boolean Implements belteBex._MdeBelegart.bIstVersandVK
    Get
      Return Me._realObject.IstVersandVK
    End Get
  End Property

  ''' <summary>
  ''' Forwards the wrapped Reservierung value as a Short without mapping it.
  ''' </summary>
  Public ReadOnly Property nReservierung() As Short Implements belteBex._MdeBelegart.nReservierung
		Get
			Return Me._realObject.Reservierung
		End Get
  End Property
End Class
