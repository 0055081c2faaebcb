-- Rows of the MDE (company) database for the device's jobs: one company, two operators,
-- a goods-receipt document type in the purchase area, two articles (the second with batches),
-- bins and the sync version of the app.
INSERT INTO abaSysSync (app, version) VALUES ('mde', '0.0.0.0')
INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Bezeichnung, Wert, Typ, Cache, Attribs) VALUES (1, 1, 0, 'Name', 'Testmandant', 0, 0, 0)
INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Lager1', 'pw1', 'Lager vorne')
INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Lager2', 'pw2', 'Lager hinten')
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge)
    VALUES ('WE', 'Wareneingang', -1, 1, 1, 1, 0, -1, 0, 1, -1, 0, 99, 100000)
-- the same goods receipt captured live (ScanModus 1: header and each position go straight to the server)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ScanModus)
    VALUES ('WEL', 'Wareneingang live', -1, 1, 2, 1, 0, -1, 0, 1, -1, 0, 99, 100000, 1)
-- both goods receipts ask for batch and best-before date of batch articles (proof duty, stock movement group)
UPDATE abaMDEBelegarten SET IstLagerbewegung = -1, MitNachweispflicht = -1 WHERE Kennzeichen IN ('WE', 'WEL')
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg)
    VALUES ('WA', 'Warenausgang (inaktiv)', 0, 2, 1, -1, 0, -1, 0)
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit)
    VALUES (1, 'A100', 'Schraube M8', 'Stk', 'Stk', 'Stk', 'Stk')
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit)
    VALUES (1, 'B200', 'Farbe weiss', 'Eimer', 'Eimer', 'Eimer', 'Eimer')
UPDATE KHKArtikel SET Chargenpflicht = 1 WHERE Mandant = 1 AND Artikelnummer = 'B200'
INSERT INTO KHKChargen (Mandant, Artikel, AuspraegungID, Charge, Verfallsdatum, FreigabeStatus, Bestand) VALUES (1, 'B200', 0, 'CH-01', '2027-06-30', 1, 10)
INSERT INTO KHKLagerorte (Mandant, Lagerkennung, Bezeichnung) VALUES (1, 'L01', 'Hauptlager')
INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung) VALUES (1, 1, 'L01', 'Regal 1')
INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung) VALUES (1, 2, 'L01', 'Regal 2')
INSERT INTO abaAiSchema (AiSchemaID, Bezeichnung) VALUES (1, 'GS1-128')
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '01', 'GTIN', 'GTIN', 2, 14, 0)
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '10', 'Charge', 'CHARGE', 2, 20, -1)
-- the date AIs carry the format the device parses their content with (best before 15, expiry 17: YYMMDD)
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge, Format) VALUES (1, '15', 'Mindesthaltbarkeitsdatum', 'MHD', 2, 6, 0, 'yyMMdd')
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge, Format) VALUES (1, '17', 'Verfallsdatum', 'VERFALL', 2, 6, 0, 'yyMMdd')
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '37', 'Menge', 'MENGE', 2, 8, -1)
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, PlatzhalterLaenge, AnbruchLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '310', 'Nettogewicht kg', 'NETTO', 3, 1, 0, 6, 0)
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'B200', 0, '04000000000002')
-- production: a PPS time capture document type (ZeitErfassungModus: the type opens the time capture, no document),
-- employees (Meier is preselected for device user Lager1), production order 4711 with work step AG10 on line 1, a standstill reason
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, IstPPS, ZeitErfassungModus)
    VALUES ('PZ', 'PPS Zeiterfassung', -1, 4, 1, 0, 0, -1, 0, -1, 1)
INSERT INTO KHKMitarbeiter (Mandant, Nummer, Matchcode, UserName, Aktiv) VALUES (1, 'M1', 'Meier', 'Lager1', -1)
INSERT INTO KHKMitarbeiter (Mandant, Nummer, Matchcode, UserName, Aktiv) VALUES (1, 'M2', 'Schulz', NULL, -1)
INSERT INTO KHKPpsFaBelege (Mandant, BelID, Matchcode, Artikelnummer, Sollmenge, PlatzID, IstEingelastet) VALUES (1, 4711, 'Tisch 120', 'A100', 10, 1, -1)
INSERT INTO KHKPpsFaBelegePositionen (Mandant, BelID, BelPosID, RessourceTyp, RessourceNummer, RessourcenummerAp, Matchcode, Dimensionstext, Sollmenge)
    VALUES (1, 4711, 1, 'AG', 'AG10', 'AP1', 'Zuschnitt', 'Platte 120 x 80', 10)
INSERT INTO KHKPpsArbeitsgaenge (Mandant, Arbeitsgangnummer, Matchcode) VALUES (1, 'AG10', 'Zuschnitt')
INSERT INTO KHKPpsStillstandsbegruendungen (Mandant, Stillstandnummer, Bezeichnung) VALUES (1, 'S1', 'Maschinenstoerung')
-- production documents: asking the production order number at the start (property 49 FertigungsauftragIDAbfrageModus 1),
-- origin of material (PpsLagerplatzFestlegen -1: order line and bin) and target of a finish report (PpsLagerplatzFestlegen 1: order and bin)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, IstPPS, MengeAenderbarModus, IstLagerplatzAenderbar, MaxAnzahlPositionen, MaxMenge)
    VALUES ('PA', 'PPS Auftrag', -1, 4, 2, 0, 0, -1, 0, -1, 1, -1, 99, 100000)
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 49, 'PA', 'FertigungsauftragIDAbfrageModus', '1', 0, 0)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, IstPPS, PpsLagerplatzFestlegen)
    VALUES ('PH', 'PPS Materialherkunft', -1, 4, 3, 0, 0, -1, 0, -1, -1)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, IstPPS, PpsLagerplatzFestlegen)
    VALUES ('PF', 'PPS Fertigmeldung Ziel', -1, 4, 4, 0, 0, -1, 0, -1, 1)
-- direct production (OnlineProduktionModus 2): the table T120 is made of 4 A100 per unit (the device books the resources of its bill of materials)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, IstPPS, OnlineProduktionModus, MengeAenderbarModus, IstLagerplatzAenderbar, MaxAnzahlPositionen, MaxMenge)
    VALUES ('PD', 'PPS Direktproduktion', -1, 4, 5, 0, 0, -1, 0, -1, 2, 1, -1, 99, 100000)
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit)
    VALUES (1, 'T120', 'Tisch 120', 'Stk', 'Stk', 'Stk', 'Stk')
INSERT INTO KHKArtikelStueckliste (Mandant, Stueckliste, Element, AuspraegungID, Menge, Sortierung) VALUES (1, 'T120', 'A100', 0, 4, 1)
-- target documents: a goods receipt against a target document chosen offline from the device database (ScanModus 3),
-- the same chosen live on the server with the document locked (ScanModus 1, lock mode 1),
-- and a goods receipt that asks for its supplier (purchase document with recipient)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ScanModus, SollbelegSperrModus)
    VALUES ('WES', 'Wareneingang Soll', -1, 1, 3, 1, 0, -1, -1, 1, -1, 0, 99, 100000, 3, 0)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ScanModus, SollbelegSperrModus)
    VALUES ('WESL', 'Wareneingang Soll live', -1, 1, 4, 1, 0, -1, -1, 1, -1, 0, 99, 100000, 1, 1)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, IstEKBeleg)
    VALUES ('WEE', 'Wareneingang Lieferant', -1, 1, 5, 1, 0, 0, 0, 1, -1, 0, 99, 100000, -1)
INSERT INTO KHKKontokorrent (Mandant, Kto, KtoArt, Matchcode, IstGesperrt) VALUES (1, '70001', 'K', 'Farbwerk Nord', 0)
INSERT INTO KHKKontokorrent (Mandant, Kto, KtoArt, Matchcode, IstGesperrt) VALUES (1, '70002', 'K', 'Schraubenhandel Sued', 0)
INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Empfaenger, Belegdatum, Referenznummer, ReferenzBelID, IstSollBeleg, Matchcode)
    VALUES (1, 'ERP', 1, 9001, 'WES', '70001', '2026-12-14', 'BE-9001', 501, -1, 'Farbwerk Nord')
INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, Einzelpreis)
    VALUES (1, 'ERP', 1, 9001, 1, 0, 'A100', 'Schraube M8', 0, 5, 5, 'Stk', 1, 0.5), (1, 'ERP', 1, 9001, 2, 1, 'B200', 'Farbe weiss', 0, 3, 3, 'Eimer', 1, 12)
INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Empfaenger, Belegdatum, Referenznummer, ReferenzBelID, IstSollBeleg, Matchcode)
    VALUES (1, 'ERP', 1, 9002, 'WESL', '70002', '2026-12-14', 'BE-9002', 502, -1, 'Schraubenhandel Sued')
INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, Einzelpreis)
    VALUES (1, 'ERP', 1, 9002, 1, 0, 'A100', 'Schraube M8', 0, 10, 10, 'Stk', 1, 0.5)
-- the columns of the target-document lists
UPDATE abaMDEBelegarten SET SollBelegBrowserID = 1 WHERE Kennzeichen IN ('WES', 'WESL')
INSERT INTO abaMdeBrowser (ID, [Table]) VALUES (1, 'abaMdeBelege')
INSERT INTO abaMdeBrowserFields (ID, [INDEX], FieldName, Caption, ColumnWidth) VALUES (1, 1, 'Referenznummer', 'Bestellung', 90), (1, 2, 'Matchcode', 'Lieferant', 140)
-- the offline target type refuses more than a target position's maximum (tolerance check 1)
UPDATE abaMDEBelegarten SET ToleranzPruefung = 1 WHERE Kennzeichen = 'WES'
UPDATE abaMdeBelegePositionen SET MengeBasisMax = MengeBasis WHERE MachineID = 'ERP' AND MdeBelID = 9001
-- an article with serial-number duty (Nachweispflicht 1): its scan opens the serial-number form
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, Nachweispflicht)
    VALUES (1, 'S300', 'Akkuschrauber', 'Stk', 'Stk', 'Stk', 'Stk', 1)
-- a pallet in stock on bin 1 (NVE 340012340000000015, scanned as 00340012340000000015) with 20 pieces of A100
INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, Aktiv, IstGeloescht, LagerplatzID, IstInBestand, FreigabeStatus, IstFreigegeben, Nettogewicht, Bruttogewicht, IstAnbruchPalette, IstScanVerarbeitet, AktuelleInventurBelegID, ProdAuftragNr)
    VALUES (1, 340012340000000015, 2026, 1, -1, 0, 1, -1, 1, -1, 20, 25, 0, 0, 0, 0)
INSERT INTO abaPalettenPos (Mandant, Versandeinheit, Belegjahr, StID, ReferenzStID, ReferenzBelPosStID, StuecklistenTyp, StuecklistenAndruck, Artikelnummer, AuspraegungID, Bezeichnung1, Bezeichnung2, Menge, MengeBasis, MengeBasisEinheit, MengeBasisNKS,
    MengeHandelseinheiten, MEHandelseinheit, MengeartHandelseinheit, MengeHandelseinheitUmrechnung, MengeVKNKS, MengeEKNKS, MengeLagerNKS, MengeVPNKS, MengeVKUmrechnung, MengeEKUmrechnung, MengeVPUmrechnung, MengeLagerUmrechnung)
    VALUES (1, 340012340000000015, 2026, 1, 0, 0, 0, 0, 'A100', 0, 'Schraube M8', '', 20, 20, 'Stk', 0, 20, 'Stk', 0, 1, 0, 0, 0, 0, 1, 1, 1, 1)
-- pallet receipt (special documents, first entry) that takes pallets not in the pallet tables (NichtVorhandenePalettenZulaessig):
-- a scanned NVE of a foreign pallet becomes a pallet position with its NVE
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, NichtVorhandenePalettenZulaessig)
    VALUES ('PE', 'Paletteneingang', -1, 6, 1, 1, 0, -1, 0, 1, -1, 0, 99, 100000, -1)
-- GS1-128 serial number (AI 21) and the GTIN of S300: 010400000000002621SN-9 in the article field gives S300 with serial number SN-9
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '21', 'Seriennummer', 'SN', 2, 20, -1)
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'S300', 0, '04000000000026')
-- stock lookup and bin checks: a removal document type (Lager area, Bestandswirkung -1 as the device compares it) counting in sales units (MengeArt 1 VK) whose stock lookup
-- lists the article's stock per bin, of a batch article per batch (IstLagerBestandAnzeigeDialog 4), bins of store L09 forbidden (property 38);
-- C300 is kept in pieces and sold in packs of 100 with stock on bins 1 and 2 and an order number at its supplier;
-- bin 3 is blocked, bin 4 blocked for stocktaking, bin 9 lies in the forbidden store
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge)
    VALUES ('EN', 'Entnahme', -1, 3, 1, -1, 1, -1, 0, 1, -1, 4, 99, 100000)
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 38, 'EN', 'VerboteneLagerorte', 'L09', 0, 0)
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, UmrechnungsfaktorVK)
    VALUES (1, 'C300', 'Kabelbinder', 'Stk', 'Stk', 'Pak', 'Pak', 100)
INSERT INTO KHKArtikelLieferant (Mandant, Artikelnummer, AuspraegungID, Lieferant, Bestellnummer) VALUES (1, 'C300', 0, 'K100', 'KB-4711')
INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (1, 'C300', 0, 1, 500), (1, 'C300', 0, 2, 300)
INSERT INTO KHKLagerorte (Mandant, Lagerkennung, Bezeichnung) VALUES (1, 'L09', 'Quarantaene')
INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung, IstGesperrt) VALUES (1, 3, 'L01', 'Regal 3', -1)
INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung, IstGesperrtInventur) VALUES (1, 4, 'L01', 'Regal 4', -1)
INSERT INTO KHKLagerplaetze (Mandant, PlatzID, Lagerkennung, Kurzbezeichnung) VALUES (1, 9, 'L09', 'Q 1')
-- online, a bin entered in the removal lists the articles stocked there (property 53 MitLagerplatzauskunft 1: show);
-- a second removal type makes the position from the bin's article (ArtikelZuLagerplatzModus 1); C300's variant row
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 53, 'EN', 'MitLagerplatzauskunft', '1', 0, 0)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ArtikelZuLagerplatzModus)
    VALUES ('EP', 'Entnahme je Lagerplatz', -1, 3, 2, -1, 0, -1, 0, 1, -1, 1, 99, 100000, 1)
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID) VALUES (1, 'C300', 0)
-- B200's main bin, where the host stand-in lists its batch stock
UPDATE KHKArtikel SET PlatzID = 1 WHERE Mandant = 1 AND Artikelnummer = 'B200'
-- quantity not changeable (MengeAenderbarModus 0): entering a bin makes the position of its article (ArtikelZuLagerplatzModus 1)
-- with the bin's whole stock as the fixed quantity (IstLagerBestandAnzeigeInMengeFeld)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, IstLagerBestandAnzeigeInMengeFeld, MaxAnzahlPositionen, MaxMenge, ArtikelZuLagerplatzModus)
    VALUES ('EF', 'Entnahme Platz leeren', -1, 3, 3, -1, 0, -1, 0, 0, -1, 1, -1, 99, 100000, 1)
-- online picking against a live target document (OnlineKommissionierungModus 1: first article, pallet start/end buttons):
-- VE Start opens a pallet, the scanned positions go onto it, VE Ende asks for the target pallet's NVE (340012340000000015)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ScanModus, SollbelegSperrModus, SollBelegBrowserID, OnlineKommissionierungModus)
    VALUES ('WESK', 'Kommissionierung Soll VE', -1, 2, 1, -1, 0, -1, -1, 1, -1, 0, 99, 100000, 1, 1, 1, 1)
INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Empfaenger, Belegdatum, Referenznummer, ReferenzBelID, IstSollBeleg, Matchcode)
    VALUES (1, 'ERP', 1, 9003, 'WESK', '70002', '2026-12-14', 'BE-9003', 503, -1, 'Schraubenhandel Sued')
INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, Einzelpreis)
    VALUES (1, 'ERP', 1, 9003, 1, 0, 'A100', 'Schraube M8', 0, 10, 10, 'Stk', 1, 0.5)
-- the picking start and end positions carry no quantity: the type allows positions with quantity 0 (property 25)
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 25, 'WESK', 'IstNullMengenErlaubt', '-1', 0, 0)
-- weight: a goods receipt with packages (property 4 MitColli 1: a GS1 weight code 310x in the quantity field opens the
-- package-weight form), the loose article K500 kept in kg with three decimals and its GTIN, and scale 1 of client 1 (the simulator's
-- default port 4001) that a scale code 8006<scale><function><control><slot> in the quantity field reads
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge)
    VALUES ('WG', 'Wareneingang Gewicht', -1, 1, 6, 1, 0, -1, 0, 1, -1, 0, 99, 100000)
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 4, 'WG', 'MitColli', '1', 0, 0)
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, DezimalstellenBasis, DezimalstellenLager, DezimalstellenVK)
    VALUES (1, 'K500', 'Kaffee lose', 'kg', 'kg', 'kg', 'kg', 3, 3, 3)
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'K500', 0, '04000000000019')
INSERT INTO abaWaage (WaageId, Mandant, Waage, IPAdresse, Port, Decimalstellen, Masseneinheit, MaxGewicht) VALUES (1, 1, 'Wareneingang', '127.0.0.1', 4001, 3, 'kg', 150)
-- the scale's log number kept with the weighed position: user field USER_WaageProtokollID of the MDE document positions (Type 3 int)
ALTER TABLE abaMdeBelegePositionen ADD USER_WaageProtokollID int NULL
INSERT INTO USysClassFields (Class, Field, Description, Type, Size, ReadOnly, ComboBoxMode) VALUES ('MDE-Belegposition', 'USER_WaageProtokollID', 'Waage-Protokoll', 3, 4, -1, 0)
-- cases: article K510 packed in cases of about 6 kg (article user field USER_ColliUmrechnung), the number of cases kept
-- with the position (user field USER_ColliAnzahl, Type 131 decimal): in WG its case-count field follows the package labels
ALTER TABLE KHKArtikel ADD USER_ColliUmrechnung decimal(21,6) NULL
ALTER TABLE abaMdeBelegePositionen ADD USER_ColliAnzahl decimal(21,6) NULL
INSERT INTO USysClassFields (Class, Field, Description, Type, Size, ReadOnly, ComboBoxMode) VALUES ('MDE-Belegposition', 'USER_ColliAnzahl', 'Colli', 131, 9, 0, 0)
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, DezimalstellenBasis, DezimalstellenLager, DezimalstellenVK, USER_ColliUmrechnung)
    VALUES (1, 'K510', 'Kaffee Karton', 'kg', 'kg', 'kg', 'kg', 3, 3, 3, 6)
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'K510', 0, '04000000000033')
-- in-store weight labels: EAN-13 with prefix 28 (article digits, then the weight in grams in places 6-10 of the content)
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '28', 'Gewichts-EAN', 'GEWICHT', 2, 11, 0)
-- goods receipt case by case (property 4 MitColli 2): for a case article the package-weight form opens right after the article
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge)
    VALUES ('WK', 'Wareneingang Colli', -1, 1, 7, 1, 0, -1, 0, 1, -1, 0, 99, 100000)
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 4, 'WK', 'MitColli', '2', 0, 0)
-- production against a work order (OnlineProduktionModus 1): the live target document AA-9004 orders 2 T120 (bill of materials,
-- StuecklistenTyp 1) with its resource 8 A100 as sub position (MdeBelPosStID); "Auflösen" on T120 resolves it
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, IstPPS, OnlineProduktionModus, MengeAenderbarModus, IstLagerplatzAenderbar, MaxAnzahlPositionen, MaxMenge, ScanModus, SollbelegSperrModus, SollBelegBrowserID)
    VALUES ('PS', 'PPS Arbeitsauftrag', -1, 4, 6, 0, 0, -1, -1, -1, 1, 1, -1, 99, 100000, 1, 1, 1)
INSERT INTO abaMdeBelege (Mandant, MachineID, SessionID, MdeBelID, MdeBelegKennzeichen, Empfaenger, Belegdatum, Referenznummer, ReferenzBelID, IstSollBeleg, Matchcode)
    VALUES (1, 'ERP', 1, 9004, 'PS', '', '2026-12-15', 'AA-9004', 504, -1, 'Arbeitsauftrag Tisch')
INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, Einzelpreis, StuecklistenTyp)
    VALUES (1, 'ERP', 1, 9004, 1, 0, 'T120', 'Tisch 120', 0, 2, 2, 'Stk', 1, 0, 1)
INSERT INTO abaMdeBelegePositionen (Mandant, MachineID, SessionID, MdeBelID, MdeBelPosID, PosIndex, Artikelnummer, Bezeichnung1, MengeArt, Menge, MengeBasis, Mengeneinheit, MengeUmrechnung, Einzelpreis, MdeBelPosStID)
    VALUES (1, 'ERP', 1, 9004, 2, 1, 'A100', 'Schraube M8', 0, 8, 8, 'Stk', 1, 0.5, 1)
