-- Rows of the MDE (company) database for the device's jobs: one company, two operators,
-- a goods-receipt document type in the purchase area, two articles (the second with batches),
-- bins and the sync version of the app.
INSERT INTO abaSysSync (app, version) VALUES ('mde', '0.0.0.0')
INSERT INTO KHKMandanten (Mandant, Eigenschaft, Jahr, Bezeichnung, Wert, Typ, Cache, Attribs) VALUES (1, 1, 0, 'Name', 'Testmandant', 0, 0, 0)
INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Lager1', 'pw1', 'Lager vorne')
INSERT INTO abaMdeUser (UserName, Password, Description) VALUES ('Lager2', 'pw2', 'Lager hinten')
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge)
    VALUES ('WE', 'Wareneingang', -1, 1, 1, 3, 0, -1, 0, 1, -1, 0, 99, 100000)
-- the same goods receipt captured live (ScanModus 1: header and each position go straight to the server)
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge, ScanModus)
    VALUES ('WEL', 'Wareneingang live', -1, 1, 2, 3, 0, -1, 0, 1, -1, 0, 99, 100000, 1)
-- both goods receipts ask for batch and best-before date of batch articles (proof duty, stock movement group)
UPDATE abaMDEBelegarten SET IstLagerbewegung = -1, MitNachweispflicht = -1 WHERE Kennzeichen IN ('WE', 'WEL')
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg)
    VALUES ('WA', 'Warenausgang (inaktiv)', 0, 2, 1, 1, 0, -1, 0)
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
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '15', 'Mindesthaltbarkeitsdatum', 'MHD', 2, 6, 0)
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '37', 'Menge', 'MENGE', 2, 8, -1)
INSERT INTO abaAiSchemaDetails (AiSchemaID, AI, Bezeichnung, Kurzbezeichnung, BezeichnerLaenge, PlatzhalterLaenge, AnbruchLaenge, Datenlaenge, VariableDatenlaenge) VALUES (1, '310', 'Nettogewicht kg', 'NETTO', 3, 1, 0, 6, 0)
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, EANNummer) VALUES (1, 'B200', 0, '04000000000002')
-- the save question as the device reads it from the synced messages (an activity event of the document when shown)
INSERT INTO abaSysMessages (ID, Language, Message, Type, Icon, [Default]) VALUES (5079, 'Deutsch', 'Beleg speichern?', 4, 32, 0)
-- a new batch entered in the batch form: the form goes on only on Yes
INSERT INTO abaSysMessages (ID, Language, Message, Type, Icon, [Default]) VALUES (5069, 'Deutsch', '''{0}'' ist nicht vorhanden! Diese Charge wird für Artikel ''{1}'' neu angelegt.', 4, 32, 0)
-- an article with serial-number duty (Nachweispflicht 1): its scan opens the serial-number form
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, Nachweispflicht)
    VALUES (1, 'S300', 'Akkuschrauber', 'Stk', 'Stk', 'Stk', 'Stk', 1)
-- a pallet in stock on bin 1 (NVE 340012340000000015, scanned as 00340012340000000015) with 20 pieces of A100
INSERT INTO abaPaletten (Mandant, Versandeinheit, Belegjahr, PalID, Aktiv, IstGeloescht, LagerplatzID, IstInBestand, FreigabeStatus, IstFreigegeben, Nettogewicht, Bruttogewicht, IstAnbruchPalette, IstScanVerarbeitet, AktuelleInventurBelegID, ProdAuftragNr)
    VALUES (1, 340012340000000015, 2026, 1, -1, 0, 1, -1, 1, -1, 20, 25, 0, 0, 0, 0)
INSERT INTO abaPalettenPos (Mandant, Versandeinheit, Belegjahr, StID, ReferenzStID, ReferenzBelPosStID, StuecklistenTyp, StuecklistenAndruck, Artikelnummer, AuspraegungID, Bezeichnung1, Bezeichnung2, Menge, MengeBasis, MengeBasisEinheit, MengeBasisNKS,
    MengeHandelseinheiten, MEHandelseinheit, MengeartHandelseinheit, MengeHandelseinheitUmrechnung, MengeVKNKS, MengeEKNKS, MengeLagerNKS, MengeVPNKS, MengeVKUmrechnung, MengeEKUmrechnung, MengeVPUmrechnung, MengeLagerUmrechnung)
    VALUES (1, 340012340000000015, 2026, 1, 0, 0, 0, 0, 'A100', 0, 'Schraube M8', '', 20, 20, 'Stk', 0, 20, 'Stk', 0, 1, 0, 0, 0, 0, 1, 1, 1, 1)
-- scale 1 of the company: the scale simulator (stubs/Waage) on port 4001
INSERT INTO abaWaage (WaageId, Mandant, Waage, IPAdresse, Port) VALUES (1, 1, 'Waage 1', '127.0.0.1', 4001)
-- an article sold by weight (kg, three decimals): its quantity comes from the scale
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, Basismengeneinheit, Verkaufsmengeneinheit, Verpackungsmengeneinheit, DezimalstellenBasis, DezimalstellenLager, DezimalstellenVK)
    VALUES (1, 'W400', 'Granulat lose', 'kg', 'kg', 'kg', 'kg', 3, 3, 3)
-- goods receipt by weight (third entry): with packages (document-type property 4, MitColli) a weight code scanned into
-- the quantity field opens the weight form
INSERT INTO abaMDEBelegarten (Kennzeichen, Bezeichnung, Aktiv, AnzeigeGruppe, AnzeigeIndex, Bestandswirkung, MengeArt, IstOhneEmpfaenger, IstSollBeleg, MengeAenderbarModus, IstLagerplatzAenderbar, IstLagerBestandAnzeigeDialog, MaxAnzahlPositionen, MaxMenge)
    VALUES ('GW', 'Wareneingang Gewicht', -1, 1, 3, 3, 0, -1, 0, 1, -1, 0, 99, 100000)
INSERT INTO abaEigenschaften (Mandant, Typ, Eigenschaft, Bereich, Bezeichnung, Wert, Datentyp, Cache) VALUES (1, 0, 4, 'GW', 'MitColli', '1', 0, 0)
