Option Explicit On
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Interop
Imports System.Runtime.InteropServices
Namespace Global.brileVo

    '''-----------------------------------------------------------------------------
    ''' Module: ArtikelRueckmeldung 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' creatable
    ''' </remarks>
    ''' <history>
    ''' 	10.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <ComImport(), Guid("DADFBA90-D8CE-48F2-A4D9-1CF64CB61DF8"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
  Public Interface _ArtikelRueckmeldung

    ''' -----------------------------------------------------------------------------
    ''' Property: dtLowerDateLimit 
    ''' <summary>
    ''' Untere Datumsgrenze. Es werden nur 
	''' Fertigungsaufträge berücksichtigt deren 
	''' Fertigstellungstermin diese übersteigt.
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1073938432)> Property dtLowerDateLimit() As Date

    ''' -----------------------------------------------------------------------------
    ''' Property: dtUpperLimit 
    ''' <summary>
    ''' Obere Datumsgrenze. Es werden nur 
	''' Fertigungsaufträge berücksichtigt deren 
	''' Fertigstellungstermin diese nicht übersteigt.
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1073938433)> Property dtUpperLimit() As Date

    ''' -----------------------------------------------------------------------------
    ''' Property: bNeueManuelleErfassung 
    ''' <summary>
    ''' Wenn =true, dann ist es eine neue Buchung, die
	''' durch die manuelle Erfassung entstehen würde.
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1073938434)> Property bNeueManuelleErfassung() As Boolean

    ''' -----------------------------------------------------------------------------
    ''' Property: Errors 
    ''' 
    ''' <remarks>
    ''' see IN:Errors
    ''' creatable
    ''' </remarks>
    ''' <history>
    ''' 	08.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027097)> ReadOnly Property Errors() As OLSysIInterop90.ErrorCollection

    ''' -----------------------------------------------------------------------------
    ''' Property: PosType 
    ''' <summary>
    ''' Positionstyp
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	03.05.2006	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027096)> ReadOnly Property PosType() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: Artikelnummer 
    ''' <summary>
    ''' Artikelnummer as in tblWawiArtikel
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027095)> ReadOnly Property Artikelnummer() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: AuspraegungID 
    ''' <summary>
    ''' AuspraegungID as in tblWawiAuspraegung
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027094)> ReadOnly Property AuspraegungID() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: Matchcode 
    ''' <summary>
    ''' Concatenation of Artikelnummer & Auspraegung (If Exists)
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027093)> ReadOnly Property Matchcode() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: PlatzID 
    ''' <summary>
    ''' Selected PlatzID
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027092)> ReadOnly Property PlatzID() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: HistorieID 
    ''' <summary>
    ''' Selected HistorieID
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027091)> ReadOnly Property HistorieID() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: Kurzbezeichnung 
    ''' <summary>
    ''' Kurzbezeichnung as in tblWawiArtikel
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027090)> ReadOnly Property Kurzbezeichnung() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: Lagermengeneinheit 
    ''' <summary>
    ''' The Lagermengeneinheit assigned to the selected 
	''' Artikel, Auspraegung and Lagerplatz from table tblWawiArtikelWawiLagerplatz
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027089)> ReadOnly Property Lagermengeneinheit() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: Basismengeneinheit 
    ''' <summary>
    ''' Basismengeneinheit as in tblWawiArtikelWawiLagerplatz
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027088)> ReadOnly Property Basismengeneinheit() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAlt 
    ''' <summary>
    ''' IN: Current value of BestandNeu read from Datenbank
	''' OUT: Bestand, as it remained after a Rückmeldung (An Artikel 
	''' could have been defined in many Fertigungsaufträge, but only
	''' some of the Fertigungsaufträge were finished)
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027087)> ReadOnly Property BestandAlt() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAltBerechnet 
    ''' <summary>
    ''' Calculated BestandAlt (e.g. using zugangssumme - abgangssumme - 
	''' abgangssumme WE - abgangssumme from the Produktion, etc) 
	''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027086)> ReadOnly Property BestandAltBerechnet() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandNeu 
    ''' <summary>
    ''' If Chargenpflicht = false, the value has to be entered in the UI
    ''' 
	''' If Chargenpflicht = true, the value is calculated in the GUI by the total 
	''' Bestand of the selected Chargen. 
    ''' 
	''' Changes once made to the Bestand of one or more Chargen have to be propagated 
	''' to this property and used to create the Buchungen.
	''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027085)> Property BestandNeu() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandNeuBasis 
    ''' <summary>
	''' If Chargenpflicht = false (BestandNeu expressed in Lagermengeneinheit)
    ''' BestandNeu = BestandNeuBasis
	''' 
	''' If Chargenpflicht = true, the Bestand of the selected Chargen is 
	''' added up and converted into Lagermengeneinheit
	''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027084)> ReadOnly Property BestandNeuBasis() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: MengeRM 
    ''' <summary>
	''' The sum of the quantities of selected Fertigungsaufträge, 
	''' expressed in Lagermengeneinheit. The displayed value is fixed. 
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027083)> ReadOnly Property MengeRM() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: MengeBasisRM 
    ''' <summary>
	''' The sum of the quantities of selected Fertigungsaufträge, 
	''' expressed in Basismengeneinheit. No user changes are possible. 
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027082)> ReadOnly Property MengeBasisRM() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: DezimalstellenLager 
    ''' <summary>
    ''' Determines the numbers of up to how many decimals the user can input
	''' quantity values (e.g. the decimals available for the Lagermengneinheit)
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027081)> ReadOnly Property DezimalstellenLager() As Short

    ''' -----------------------------------------------------------------------------
    ''' Property: DezimalstellenBasis 
    ''' <summary>
	''' Determines the numbers of up to how many decimals the user can 
	''' input Chargen or Seriennummer quantity values
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027080)> ReadOnly Property DezimalstellenBasis() As Short

    ''' -----------------------------------------------------------------------------
    ''' Property: UmrechnungsfaktorLME 
    ''' <summary>
	''' The Umrechnungsfaktor assigned to the selected 
	''' Artikel, Auspraegung and Lagerplatz from table tblWawiArtikelWawiLagerplatz
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027079)> ReadOnly Property UmrechnungsfaktorLME() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: Chargenpflicht 
    ''' <summary>
    ''' Chargenpflicht for this Artikel/Auspraegung/Lagerplatz
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027078)> ReadOnly Property Chargenpflicht() As Boolean

    ''' -----------------------------------------------------------------------------
    ''' Property: Nachweispflicht 
    ''' <summary>
    ''' Returns the value of the Nachweispflicht field of the Lagerplatz
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027077)> ReadOnly Property Nachweispflicht() As Boolean

    ''' -----------------------------------------------------------------------------
    ''' Property: FertigungsauftraegeText 
    ''' <summary>
    ''' Used by the GUI to display a more or less descriptive text
	''' depending on the Fertigungsauftraege collection values, like
	''' 'n Fertigungsauftraege ausgewaehlt, '<no data>'. FaBelIDs may be added
	''' here if there is space available. bRecalculateMengeRM=true on call.
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027076)> ReadOnly Property FertigungsauftraegeText() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: Fertigungsauftraege 
    ''' <summary>
    ''' CRUD method. For each selected Fertigungsauftrag
    ''' there is an enabled Fertigungsauftrag object, having 
    ''' as data member the enabled Produktion object, all Chargen 
	''' assigned to all Produktions referring to the Fertigungsauftrag 
    ''' 
	''' The new fertigungsaueftraege collection supposedly fully represents
	''' the update of the user UI. To adapt the collection of 
	''' previously selected fertigungsauftraege to the new collection
	''' that reflects the user choice the following algorithm is used
	''' 
	''' For each newly selected Fertigungsauftrag:
	'''	 If the Fertigungsauftrag was previously unselected then
	'''		add a new enabled Fertigungsauftrag to mFertigungsauftraege
	'''	 Else Collection was previously selected and remains selected. Nothing is done.
	'''	At this point the collection of selected fertigungsauftraege matches the updated
	'''	user selection
	'''
	'''	Finally each previously selected Fertigungsauftrag still in the mFertigungsauftraege 
	'''	that is no longer selected will have its Produktion object disabled
    ''' 
	''' Only enabled Produktion objects are changed in the database, therefore
	''' the Produktionen previously selected but now unselected need not be disabled
	''' 
	''' The Fertigstellungsmenge of each new Fertigungsauftrag is maximal,
	''' i.e. Fertigstellungsmenge = Faconmenge(?)- Menge von bereits gebuchten Positionen - istmenge
	''' 
	''' For each new Fertigungsauftrag added to mFertigungsauftraege
	''' no assignments of RM-Positions to the Produktion is done
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027075)> Property Fertigungsauftraege() As ArtikelRueckmeldungFaCol

    ''' -----------------------------------------------------------------------------
    ''' Property: LagerbestaendeHistorieBuchungen 
    ''' 
    ''' <remarks>
    ''' see IN:LagerbestHistBuchungCol
    ''' </remarks>
    ''' <history>
    ''' 	08.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027074)> ReadOnly Property LagerbestaendeHistorieBuchungen() As LagerbestHistBuchungCol

    ''' -----------------------------------------------------------------------------
    ''' Property: Chargen 
    ''' <summary>
	''' If Chargenpflicht=true, returns the collection of available Chargen enabled 
	''' on first invocation (the GUI would select/unselect them using the 
	''' Me.ChargenSelDeSel(..) method)
	''' 
	''' If there are no Chargen available or Chargenpflicht = false empty collection
    ''' </summary>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027073)> ReadOnly Property Chargen() As ArtikelRueckmeldungChCol

    ''' -----------------------------------------------------------------------------
    ''' Property: Seriennummern 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	08.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027072)> ReadOnly Property Seriennummern() As ArtikelRueckmeldungSnCol

    ''' -----------------------------------------------------------------------------
    ''' Sub: Initialize 
    ''' 
    ''' <remarams>
    ''' After selecting an Artikel, Auspraegung and Lagerplatz from the GUI
	''' the method is called.
	''' 
	''' If the Chargenpflicht=true, the available chargen are retrieved 
	''' from Database and a collection is built from them.
	''' 
	''' If the Chargenpflicht=false and Nachweispflicht = true, the Seriennummern
	''' are retrieved from Database and a collection is built from them.
	''' </remarams>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809370)> Sub Initialize(ByVal Man As OLSysIInterop90.Mandant, ByVal Artikelnummer As String, ByVal AuspraegungID As Integer, ByVal HistorieID As Integer)

    ''' -----------------------------------------------------------------------------
    ''' Sub: InitializeLagerplatzDetails 
    ''' <summary>
	''' The available WawiLagerplatz are read from Database and an
	''' usefull WawiLagerplatz is read. The Lagermengeneinheit,
	''' Basismengeneinheit, number of decimals, Umrechnungsfactor
	''' and Chargenpflicht are set.
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809371)> Sub InitializeLagerplatzDetails(ByVal PlatzID As Integer)

    ''' -----------------------------------------------------------------------------
    ''' Sub: ProposeFertigungsauftraege 
    ''' <summary>
	''' FaBelIDs are identified as belonging to expired Fertigungsaufträge
	''' and a fertigungsaufträge collection is filled.
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809372)> Sub ProposeFertigungsauftraege(ByVal LetzteLeerung As Date, ByVal AktuelleLeerung As Date, ByVal bAllLager As Boolean, ByVal MitMengenAufteilung As Boolean)

    ''' -----------------------------------------------------------------------------
    ''' Sub: SetBestandAlt 
    ''' <summary>
    ''' Setter for the respective data members
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809373)> Sub SetBestandAlt(<MarshalAs(UnmanagedType.Currency)> ByVal BestandAlt As Decimal, <MarshalAs(UnmanagedType.Currency)> ByVal BestandAltBerechnet As Decimal)

    ''' -----------------------------------------------------------------------------
    ''' Function: CanPullCharge 
    ''' <summary>
    ''' sCharge is the value of the Charge selected in the GUI.
	''' dtDateFrom, dtDateTo are the values of the time limit evaluators
	''' selected in the GUI. If any value is null, the respective 
	''' DateDefault is taken as value.
	''' cMenge is the value entered in the UI in the Charge's Menge textbox.
    ''' 
	''' The Methode retrieves from Database the Bestand of the selected 
	''' AuspraegungID for the selected PlatzID and HistorieID in Terms of
	''' the Charge found and selected in the UI. 
    ''' 
    ''' If the Bestand retrieved from DB  >= cMenge (entered in the UI težtbox)
	''' Then function returns true.
	''' Else function returns false
    ''' </summary>
    ''' <returns>
	''' True if enough substance, False otherwise
    ''' </returns>
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' 	08.12.2008	Added 2 new params dtDateFrom, dtDateTo
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809374)> Function CanPullCharge(ByVal sCharge As String, <MarshalAs(UnmanagedType.Currency)> ByVal cMenge As Decimal, ByVal dtDateFrom As Date, ByVal dtDateTo As Date) As Boolean

    ''' -----------------------------------------------------------------------------
    ''' Function: GetLowerLimit 
    ''' <summary>
    ''' returns a new date increased by one month with respect
	''' that 31.12.2008 +=1 month = 31.01.2009
	''' 
	''' e.g if 31.05.2008 then if 31.07.2008
	''' if 30.11.2008 then 30.12.2008
	''' if feb (leap or not) then never returns Last day in month
	''' 
	''' It has the BO communication task to avoid any situation
	''' that after the first start of the program, a change
	''' of parameter had to be done by the user so to run the program
	''' but after that once again the parameter had to be changed
	''' or reset.
	''' </summary>
	''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809375)> Function GetLowerLimit(ByVal lastLowerLimit As Date) As Date

    ''' -----------------------------------------------------------------------------
    ''' Function: GetMinimalLowerLimit
    ''' <summary>
    ''' returns a date as upperlimit - 24 months.
	''' It is used as minimum value to be entered in the dtLowerLimit 
	''' calendar control. It has also the BO communication task not to
	''' allow the user to choose a end date ower all possible limit
    ''' </summary>
	''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldung
    ''' </remarks>
    ''' <history>
    ''' 	15.09.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809376)> Function GetMinimalLowerLimit(ByVal upperLimit As Date) As Date

  End Interface 'ArtikelRueckmeldung


  ''' -----------------------------------------------------------------------------
    ''' Module: ArtikelRueckmeldungCh 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' creatable
    ''' </remarks>
    ''' <history>
    ''' 	10.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
  <ComImport(), Guid("E94AA480-E414-43BE-82BD-31F52597043C"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
  Public Interface _ArtikelRueckmeldungCh

    ''' -----------------------------------------------------------------------------
    ''' Property: Parent 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027081)> ReadOnly Property Parent() As ArtikelRueckmeldung

    ''' -----------------------------------------------------------------------------
    ''' Property: PosType 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	03.05.2006	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027080)> ReadOnly Property PosType() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: Charge 
    ''' <summary>
    ''' Charge as in tblWawiCharge
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027079)> ReadOnly Property Charge() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: Verfallsdatum 
    ''' <summary>
    ''' Verfallsdatum as in tblWawiCharge
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027078)> ReadOnly Property Verfallsdatum() As Date

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAlt 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027077)> ReadOnly Property BestandAlt() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAltBerechnet 
    ''' <summary>
	''' The Methode retrieves from Database the Bestand of the selected 
	''' AuspraegungID for the selected PlatzID and HistorieID in Terms of
	''' the current Charge.   
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027076)> ReadOnly Property BestandAltBerechnet() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandNeu 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027075)> Property BestandNeu() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAktuell 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027074)> ReadOnly Property BestandAktuell() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: MengeBasisRM 
    ''' <summary>
    ''' When updated in the UI, the value of BestandNeu is 
    ''' parsed into BestandAktuell in terms of Bestand, MengeRM, 
    ''' MengeBasisRM, MengeDifferenzBasis and MengeDifferenzeRM
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027073)> ReadOnly Property MengeBasisRM() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: Basismengeneinheit 
    ''' <summary>
    ''' BaseMengeneinheit of the current importing Charge
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027072)> ReadOnly Property Basismengeneinheit() As String

    ''' -----------------------------------------------------------------------------
    ''' Sub: Initialize 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungCh
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809354)> Sub Initialize(ByVal Parent As ArtikelRueckmeldung, ByVal Charge As String)

  End Interface 'ArtikelRueckmeldungCh

  
  ''' -----------------------------------------------------------------------------
    ''' Module: ArtikelRueckmeldungFa 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' creatable 
    ''' </remarks>
    ''' <history>
    ''' 	10.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
  <ComImport(), Guid("CBAD621C-B590-435F-BAD0-493812615FA9"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
  Public Interface _ArtikelRueckmeldungFa

    ''' -----------------------------------------------------------------------------
    ''' Property: Parent 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027081)> ReadOnly Property Parent() As ArtikelRueckmeldung

    ''' -----------------------------------------------------------------------------
    ''' Property: PosType 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	03.05.2006	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027080)> ReadOnly Property PosType() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: FaBelID 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027079)> ReadOnly Property FaBelID() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: Artikelnummer 
    ''' <summary>
    ''' Artikelnummer as in tblWawiArtikel. In case Produktion was not available
    ''' the Artikelnummer available at time of creating Produktion
    ''' will be transfered
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027078)> ReadOnly Property Artikelnummer() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: Matchcode 
    ''' <summary>
    ''' Concatenation of Artikelnummer & Auspraegung (If Exists) 
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027077)> ReadOnly Property Matchcode() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: Fertigungsmenge 
    ''' <summary>
	''' Fertigungsmenge was expressed in Lagermengeneinheit in Produktion 
	''' and is returned in Basis Mengeneinheit (as in tblWawiArtikel.BasisME)
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027076)> ReadOnly Property Fertigungsmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: Istmenge 
    ''' <summary>
	''' Istmenge was expressed in Lagermengeneinheit in Produktion 
	''' and is returned in Basis Mengeneinheit (as in tblWawiArtikel.BasisME)
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027075)> ReadOnly Property Istmenge() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: MengeRmMaterialGesamt 
    ''' <summary>
	''' The value is the sum of RM-mengen assigned to this fertigungsauftrag
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027074)> ReadOnly Property MengeRmMaterialGesamt() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: MengeRM 
    ''' <summary>
	''' Range: 0 - Fertigstellungsmenge
    ''' ----------------------------------------------------------------------
	''' When a Fertigungsauftrag is selected in the GUI as a new selected
	''' position it's initial value of MengeRM is Fertigstellungsmenge
	'''
	''' If the Fertigungsauftrag was previously selected and only Wareneingang 
	'''	was posted so far, then MengeRM=Fertigstellungsmenge-Istmenge
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027073)> Property MengeRM() As <MarshalAs(UnmanagedType.Currency)> Decimal

    ''' -----------------------------------------------------------------------------
    ''' Property: AuswahlManuell 
    ''' <summary>
	''' = true If multiple Rückmeldung was done manually (by entering values in
	''' text controls and selecting the RM-Positionen in the GUI to be assigned
	''' to this fertigungsaufrag
	''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027072)> Property AuswahlManuell() As Boolean
    ''' -----------------------------------------------------------------------------
    ''' Sub: Initialize 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungFa
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809354)> Sub Initialize(ByVal Parent As ArtikelRueckmeldung, ByVal FaBelID As Integer)


  End Interface 'ArtikelRueckmeldungFa

  
  ''' -----------------------------------------------------------------------------
    ''' Module: ArtikelRueckmeldungSn 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' creatable 
    ''' </remarks>
    ''' <history>
    ''' 	10.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
  <ComImport(), Guid("31C9E9C8-DEC7-4CFC-9B72-035C44662CB3"), InterfaceType(ComInterfaceType.InterfaceIsDual)> _
  Public Interface _ArtikelRueckmeldungSn

    ''' -----------------------------------------------------------------------------
    ''' Property: Parent 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027079)> ReadOnly Property Parent() As ArtikelRueckmeldung

    ''' -----------------------------------------------------------------------------
    ''' Property: PosType 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	03.05.2006	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027078)> ReadOnly Property PosType() As Integer

    ''' -----------------------------------------------------------------------------
    ''' Property: SerienNr 
    ''' <summary>
    ''' SerienNr as in tblWawiCharge
    ''' </summary>
    '''
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027077)> ReadOnly Property SerienNr() As String

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAlt 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027076)> ReadOnly Property BestandAlt() As Short

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAltBerechnet 
    ''' <summary>
	''' The Methode retrieves from Database the Bestand of the selected 
	''' AuspraegungID for the selected PlatzID and HistorieID in Terms of
	''' the current Seriennummer.  
    ''' </summary>
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027075)> ReadOnly Property BestandAltBerechnet() As Short

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandNeu 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027074)> Property BestandNeu() As Short

    ''' -----------------------------------------------------------------------------
    ''' Property: BestandAktuell 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027073)> ReadOnly Property BestandAktuell() As Short

    ''' -----------------------------------------------------------------------------
    ''' Property: MengeBasisRM 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1745027072)> ReadOnly Property MengeBasisRM() As Short

    ''' -----------------------------------------------------------------------------
    ''' Sub: Initialize 
    ''' 
    ''' <remarks>
    ''' see IN:ArtikelRueckmeldungSn
    ''' </remarks>
    ''' <history>
    ''' 	09.10.2008	created
    ''' </history>
    ''' -----------------------------------------------------------------------------
    <DispId(1610809352)> Sub Initialize(ByVal Parent As ArtikelRueckmeldung, ByVal SerienNr As String)

  End Interface 'ArtikelRueckmeldungSn
  
End Namespace 'brileVo
