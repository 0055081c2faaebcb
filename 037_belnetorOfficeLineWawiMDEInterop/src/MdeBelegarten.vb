' Lets COM clients query MDE document-type settings by client (Mandant) and document key without
' first holding a document-type object. Every lookup method follows the same path. It passes the
' key to COMInteropHelper.HandleString, casts the COM client argument to its concrete interop
' class to reach the underlying .NET client through GetRealObject, and calls the matching shared
' method of the wrapped .NET class. goMdeBelegArt differs only in its result: it wraps the
' looked-up object in a new MdeBelegart COM wrapper, so many settings can be read from one object.
' No lookup touches the instance held in _realObject, which serves only GetRealObject.
Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools
Imports belteBex

<ProgId("belteBex.MdeBelegarten"), ComDefaultInterface(GetType(belteBex._MdeBelegarten)), Guid("d57fc9f2-edf1-4d84-8f93-a56133badb70"), ClassInterface(ClassInterfaceType.None)> _
Public Class MdeBelegarten
  Implements belteBex.MdeBelegarten

  ''' <summary>
  ''' Only GetRealObject reads this field. Every lookup below calls shared members and ignores it,
  ''' so any instance works for lookups, including one made by COM activation through the
  ''' parameterless constructor.
  ''' </summary>
  Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegarten
	''' <summary>
	''' Create a new MDE.Interop.MdeBelegArten COM object 
	''' </summary>
	Public Sub New()
		MyBase.New()
		_realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegarten
	End Sub

	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegarten)
		MyBase.New()
		_realObject = realObject
	End Sub

  ''' <summary>
  ''' Returns the instance given to or created by the constructor. None of the keyed lookups in this
  ''' class has changed it.
  ''' </summary>
  Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBelegarten
    Return _realObject
  End Function

  ''' <summary>
  ''' Builds a new COM wrapper on each call, so two calls with the same key give two distinct COM
  ''' objects. It suits callers that need several settings of one document type, since one wrapper
  ''' can then answer all of them.
  ''' </summary>
  Public Function goMdeBelegArt(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeBelegart Implements belteBex._MdeBelegarten.goMdeBelegArt
    ' Every method in this class passes the key to HandleString before the lookup. A new method
    ' should keep this first step so its key goes through the same handling as the others.
    COMInteropHelper.HandleString(belegkennzeichen)
    ' CType to the concrete client class throws InvalidCastException if the COM caller passes some
    ' other implementation of the client interface. A Nothing client gets through the cast but
    ' then fails with NullReferenceException at GetRealObject.
    Return New Interop.MdeBelegart(belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegArt(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen))
  End Function

  Public Function gsMdeBelegartBezeichnung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As String Implements belteBex._MdeBelegarten.gsMdeBelegartBezeichnung
    COMInteropHelper.HandleString(belegkennzeichen)
    ' Returns the text from the shared lookup unchanged. What it gives for an unknown key is
    ' decided there, not here.
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartBezeichnung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gsMdeBelegartStandardtext(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As String Implements belteBex._MdeBelegarten.gsMdeBelegartStandardtext
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartStandardtext(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

	''' <summary>
	''' The gb-prefixed methods from here on each return one Boolean for the key and have
	''' counterparts among the b-prefixed properties of MdeBelegart. Each call runs its own lookup,
	''' so reading many flags this way means many lookups.
	''' </summary>
	Public Function gbMdeBelegartIstVK(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstVK
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstVK(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstEK(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstEK
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstEK(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstBestellDispo(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstBestellDispo
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstBestellDispo(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstInventur(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstInventur
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstInventur(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstLagerbewegung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstLagerbewegung
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstLagerbewegung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

	Public Function gbMdeBelegartIstSonderbeleg(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstSonderbeleg
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstSonderbeleg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

  Public Function gbMdeBelegartIstMultibeleg(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstMultibeleg
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstMultibeleg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstKommissionierung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstKommissionierung
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstKommissionierung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstPPS(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstPPS
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstPPS(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstPpsZeiterfassung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstPpsZeiterfassung
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstPpsZeiterfassung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

	Public Function gbMdeBelegartIstPpsRueckmeldung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstPpsRueckmeldung
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstPpsRueckmeldung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

	Public Function gbMdeBelegartIstPpsVerladungVK(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstPpsVerladungVK
	    COMInteropHelper.HandleString(belegkennzeichen)
	    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstPpsVerladungVK(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

	Public Function gbMdeBelegartIstSollBeleg(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstSollBeleg
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstSollBeleg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartIstOhneEmpfaenger(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstOhneEmpfaenger
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstOhneEmpfaenger(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartMitNachweisPflicht(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartMitNachweisPflicht
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartMitNachweisPflicht(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  ''' <summary>
  ''' Returned typed as the COM enum MdeMengePalettenAenderbarModus, the same enum type
  ''' MdeBelegart.lMengePalettenAenderbarModus uses.
  ''' </summary>
  Public Function glMdeBelegartMengePalettenAenderbarModus(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeMengePalettenAenderbarModus Implements belteBex._MdeBelegarten.glMdeBelegartMengePalettenAenderbarModus
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartMengePalettenAenderbarModus(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

	Public Function gbMdeBelegartIstDruckQuellPalettenetikett(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstDruckQuellPalettenetikett
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstDruckQuellPalettenetikett(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

	Public Function gbMdeBelegartIstDruckZielPalettenetikett(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstDruckZielPalettenetikett
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstDruckZielPalettenetikett(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

	Public Function gbMdeBelegartIstDruckPalettenProtokoll(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstDruckPalettenProtokoll
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstDruckPalettenProtokoll(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

  ''' <summary>
  ''' Eine Standardeigenschaft, die festlegt, ob ein Beleg fortgesetzt werden darf oder nicht, wurde nicht im MDE hinzugefügt
  ''' </summary>
  Public Function glMdeBelegartZielbelegFortsetzenModus(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeZielbelegFortsetzenModus Implements belteBex._MdeBelegarten.glMdeBelegartZielbelegFortsetzenModus
    ' Returned typed as MdeZielbelegFortsetzenModus, the same enum type as
    ' MdeBelegart.lZielbelegFortsetzenModus.
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartZielbelegFortsetzenModus(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  ''' <summary>
  ''' Eine Standardeigenschaft, die festlegt, ob ein Beleg online kommissioniert werden soll oder nicht, wurde nicht im MDE hinzugefügt
  ''' </summary>
  Public Function glMdeBelegartOnlineKommissionierungModus(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MdeOnlineKommissionierungModus Implements belteBex._MdeBelegarten.glMdeBelegartOnlineKommissionierungModus
    ' Returned typed as MdeOnlineKommissionierungModus, the same enum type as
    ' MdeBelegart.lOnlineKommissionierungModus.
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartOnlineKommissionierungModus(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartMitPositionsReferenzen(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartMitPositionsReferenzen
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartMitPositionsReferenzen(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

  Public Function gbMdeBelegartMitUserFields(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartMitUserFields
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartMitUserFields(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

	''' <summary>
	''' Returns the value as a String. Unlike MdeBelegart.sMdeFolgeBelegart, this method is bound to
	''' the COM interface, so COM clients reach the setting here.
	''' </summary>
	Public Function gsMdeFolgeBelegart(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As String Implements belteBex._MdeBelegarten.gsMdeFolgeBelegart
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeFolgeBelegart(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

  ''' <summary>
  ''' This method has no Implements clause, so .NET code can reach it but COM clients cannot through
  ''' the default interface. It returns an Integer, while MdeBelegart.lMdePruefModePalInBest returns
  ''' its value's ToString text.
  ''' </summary>
  Public Function glMdePruefModePalInBest(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Integer
    COMInteropHelper.HandleString(belegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdePruefModePalInBest(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

	Public Function gnMdeBelegartMitSollChargen(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Short Implements belteBex._MdeBelegarten.gnMdeBelegartMitSollChargen
		COMInteropHelper.HandleString(belegkennzeichen)
		' Calls MdeBelegartSollChargenModus, so the Short returned is that mode's numeric value,
		' matching MdeBelegart.nMitSollchargen.
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartSollChargenModus(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

  Public Function gnMdeBelegartPalInPalWirkung(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As belteBex.MDE_MODES_PAL_IN_PAL_WIRKUNG Implements belteBex._MdeBelegarten.gnMdeBelegartPalInPalWirkung
    COMInteropHelper.HandleString(belegkennzeichen)
    ' Returned typed as the COM enum MDE_MODES_PAL_IN_PAL_WIRKUNG, like
    ' MdeBelegart.nPalInPalWirkung.
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartPalInPalWirkung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
  End Function

	''' <summary>
	''' Forwards to the .NET method of the same name and returns a Short. MdeBelegart.lMengeArt
	''' types its value as MDE_MENGEART, so COM clients get a number here and an enum there.
	''' </summary>
	Public Function glMdeBelegartMengeArt(ByVal man As OLSysIInterop90.Mandant, ByVal belegkennzeichen As String) As Short Implements belteBex._MdeBelegarten.glMdeBelegartMengeArt
		COMInteropHelper.HandleString(belegkennzeichen)
		Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.glMdeBelegartMengeArt(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegkennzeichen)
	End Function

  ''' <summary>
  ''' The parameters are named oMan and sBelegkennzeichen, but the path is the same as in every
  ''' other lookup: key handling, client cast, then the shared lookup.
  ''' </summary>
  Public Function gbMdeBelegartIstVersandVK(ByVal oMan As OLSysIInterop90.Mandant, ByVal sBelegkennzeichen As String) As Boolean Implements belteBex._MdeBelegarten.gbMdeBelegartIstVersandVK
    COMInteropHelper.HandleString(sBelegkennzeichen)
    Return belnetor.OfficeLine.Wawi.MDE.MdeBelegarten.MdeBelegartIstVersandVK(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sBelegkennzeichen)
  End Function

End Class
