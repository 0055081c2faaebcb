-- Test company 123 for the availability tests: the customer D100001, sales articles bought from a
-- supplier and sales articles produced (with a resource head), and stock of one of them.
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, IstVerkaufsartikel, IstBestellartikel) VALUES (123, 'H100', 'Handelsware 1', 'Stk', -1, -1);
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, IstVerkaufsartikel, IstBestellartikel) VALUES (123, 'H200', 'Handelsware 2', 'Stk', -1, -1);
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, IstVerkaufsartikel, IstFertigungsartikel) VALUES (123, 'F100', 'Fertigware', 'Stk', -1, -1);
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, Hauptlieferant) VALUES (123, 'H100', 0, 'K100000');
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID, LetzterLieferant) VALUES (123, 'H200', 0, 'K100001');
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID) VALUES (123, 'F100', 0);
INSERT INTO KHKPpsRessourcenkopf (Mandant, Artikelnummer, AuspraegungID) VALUES (123, 'F100', 0);
INSERT INTO KHKLagerplatzbestaende (Mandant, Artikelnummer, AuspraegungID, PlatzID, Bestand) VALUES (123, 'H100', 0, 1, 15);
