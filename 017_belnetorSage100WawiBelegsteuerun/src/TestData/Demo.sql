-- Demo company 123 for the document-control tests: the articles and accounts they name, the
-- purchase order 1946 and the sales order 860 they load, and two recorded services of one account.
INSERT INTO KHKArtikel (Mandant, Artikelnummer, Bezeichnung1, Lagermengeneinheit, IstVerkaufsartikel, IstBestellartikel) VALUES (123, '10300000', 'Zubehoer', 'Stk', -1, -1);
INSERT INTO KHKArtikelVarianten (Mandant, Artikelnummer, AuspraegungID) VALUES (123, '10300000', 0);
INSERT INTO KHKEKBelege (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (123, 1946, 2024, 'EBB', 1946, '2024-08-01', 'K100000');
INSERT INTO KHKEKBelegePositionen (Mandant, BelPosID, BelID, Position, Artikelnummer, AuspraegungID, Menge, MengeBasis, Mengeneinheit) VALUES (123, 19461, 1946, 1, '10300000', 0, 5, 5, 'Stk');
INSERT INTO KHKVKBelege (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (123, 860, 2024, 'VVA', 860, '2024-08-01', 'D100000');
INSERT INTO KHKVKBelegePositionen (Mandant, BelPosID, BelID, Position, Artikelnummer, AuspraegungID, Menge, MengeBasis, Mengeneinheit) VALUES (123, 8601, 860, 1, '10300000', 0, 2, 2, 'Stk');
INSERT INTO abaBelegSteuerungLeistungen (Mandant, Konto, Artikelnummer, Menge, Leistungsdatum) VALUES (123, 'D100000', '10300000', 3, '2024-08-01');
INSERT INTO abaBelegSteuerungLeistungen (Mandant, Konto, Artikelnummer, Menge, Leistungsdatum) VALUES (123, 'D100000', '10300000', 4, '2024-08-02');
