-- Stand-in seed of the journals and milk intake (ZatvOtkupTests, ProdazbaTests).
-- Journal 10/78 of June does not balance (a credit of 100 on account 7878 with no debit), so
-- a-zatvnal leaves it open and names it.
INSERT INTO Anal (Kto_Anal, ImeAnal, Kto_Sint) VALUES ('7878', 'Prihodi 78', '787');
INSERT INTO Nalozi (Sifra_Nal, Broj_Nal, Datum_Nal) VALUES (10, 78, '2026-06-30');
INSERT INTO GStav (Sifra_Nal, Broj_Nal, Datum_Nal, Datum_Dok, Kto_Anal, Dolzi, Pobaruva, OdKade, Sts_Kniz, KolkuVrski, RbrNalog, Opis, Opis2)
VALUES (10, 78, '2026-06-30', '2026-06-30', '7878', 0, 100, 'S', 'N', 0, 1, 'Nalog bez saldo 78', '');
-- The milk suppliers of the client mark (KDrugo1) 78: cooperant 780001 has delivered nothing yet;
-- a-otkupmleko with the mark chosen lists him for his first receipt.
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (78, 'Kooperanti 78');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Kdrugo1)
VALUES ('780001', 'Kooperant 78', 'Selo 78', 'Bitola', '', '', 'D', 78);
-- Mark 71's two cooperants (a-otkupmleko in the purchase unit 983: a retry after one row failed).
INSERT INTO KDrugo1 (Sifra_1K, Ime_1K) VALUES (71, 'Kooperanti 71');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, Kdrugo1)
VALUES ('710001', 'Kooperant 71', 'Selo 71', 'Bitola', '', '', 'D', 71), ('710002', 'Kooperant 72', 'Selo 71', 'Bitola', '', '', 'D', 71);
