-- Stand-in seed of the consignment procedures (ProcSifrTests), all in unit 82:
-- consignment documents in a currency (a-konsdok, MaskKonsDok / BazaKonsDok) of type 820, a receipt
-- into consignment (Dev D, Sifra_Za 2, TipDok 1, Vl_Izl V, as the screen takes them), from supplier
-- 820001 on account 2200.
INSERT INTO OrgEd (Sifra_OE, ImeOrg, GolMal, SMatFin, CeniSoDanok, DanDokMaska, OrgGrad)
VALUES (82, 'Konsignacija 82', 'G', 'M', 'N', 'N', 'Skopje');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven) VALUES ('820001', 'Dobavuvac 82', 'Ulica 82', 'Graz', '', '', 'D');
INSERT INTO TipDok (Sifra_dok, ImeDok, Sifra_Nal, NaslovDok, DaliMater, Dev, Plus_Minus, Vl_Izl, TipDok, Sifra_Za, DaliFin, DaliMarza, DaliFisc, ImaDanok, Zaokr_Suma_Dok, KoeKto)
VALUES (820, 'Vlez konsignacija', 0, 'PRIEM VO KONSIGNACIJA', 'D', 'D', '+', 'V', '1', '2', 'N', 'N', 'N', 'N', 12, '2200');
-- Its receipt 82/820/1 of 1.12.2026: 10 kg of flour at 2.50 EUR (rate 61.5), whose price a new
-- receipt of the article proposes (SP_SostArtKons).
INSERT INTO DevKons (Sifra_OE, Sifra_Dok, Broj_Kons, Storno, Identif_Br, Datum_dok, ECD, Opis, KojaVal, Kurs, Sifra_kup, Kto, Sifra_nal, Rok_Dosp,
                     DevIznos, Datum_Mag, VlIzl, Koleti, Bruto, Neto, TekstPosle)
VALUES (82, 820, 1, 'N', '', '2026-12-01 00:00:00', 'ECD-821', '', '978', 61.5, '820001', '2200', 0, 0, 25, '2026-12-01 00:00:00', 'V', '0', '0', '0', '');
INSERT INTO DevStavKons (Sifra_Oe, Sifra_Dok, Broj_Kons, VlIzl, Datum_Mag, Rbr, Sifra_Art, Kolic, DevCena, CenaIznos, PTar, POsn, DenCena, Koleti, Bruto, Neto, Cena_Pak, Uces)
VALUES (82, 820, 1, 'V', '2026-12-01 00:00:00', 1, '001001', 10, 2.5, 'N', '002', 0, 153.75, 0, 0, 0, 0, 0);
