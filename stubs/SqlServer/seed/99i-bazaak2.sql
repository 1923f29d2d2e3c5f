-- Stand-in seed of issue 42's record screens, second part of the first half (bazaak2): unit 94's
-- codes (clients 0094xx, articles 94xxxx, types and groups 94x).

-- Unit 94 (seed/94-menadzment.sql) works with subgroup 940001 (group 94) and its client 009401 of
-- client type 94; article 940001 of that subgroup.
INSERT INTO Grupi (Sifra_Gr, Ime_Gr) VALUES ('94', 'Grupa 94');
INSERT INTO Podgrupi (Sifra_Podg, Ime_Podg, Sifra_Gr) VALUES ('940001', 'Podgrupa 94', '94');
INSERT INTO TipKomint (Sifra_Tip, ImeTip, Alt_ImeTip) VALUES ('94', 'Kupuvaci 94', '');
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen, Aktiven, TipKup) VALUES ('009401', 'Kupuvac 94', 'Ulica 94', 'Skopje', '', '', 'D', '94');
INSERT INTO KatArt (Sifra_Art, ImeArt, EdMera, Sifra_Tar, Sifra_Podg, SMatUsl, Aktiven, SeVodiNaZaliha, Koef, Nabavna, Fakturna, DogCena, MalCena, GotCena, Cena, Drugo1)
VALUES ('940001', 'Kafe 94', 'kg', '001', '940001', 'M', 'D', 'D', 1, 50, 60, 60, 70, 70, 60, 94);

-- Prices an item of unit 94 is proposed or shown (MaterijalTests): group of units GR94 (unit 94)
-- sells 940001 at 77 (Konfig cena_grupa_predl D); client type 94 has 4 % (and 1 %) off
-- subgroup 940001 (Konfig rabat_od_podgr D); client 009401 has 6 % off the articles of division 94
-- (Drugo1; Konfig cenkompodgr_spec D, cenkompodgr_kojapodel 1); periodic price list 94 of unit 94
-- has 940001 at 72.50 through 2026 (Alt+M).
INSERT INTO GrOrg (Sif_GrOrg, Ime_GrOrg, Aktivna) VALUES ('GR94', 'Grupa edinici 94', 'D');
INSERT INTO SGrOrg (Sif_GrOrg, Sifra_OE) VALUES ('GR94', 94);
INSERT INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten) VALUES ('940001', 'GR94', 77, 'D', 0, '');
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('940001', '94', 'P', 4, 1);
INSERT INTO CenPoPodgr (Sifra_Podelba, TipKup, Tip_Podelba, Uces, Uces2) VALUES ('94', '009401', 'A', 6, 0);
INSERT INTO TipPerCenovnik (Sifra_TipC, ImeTipC, Prioritet, TipCen, DanCeni, Zaokr_ZC) VALUES ('94', 'Akcija 94', 1, '1', 'N', '0');
INSERT INTO TipPerCenVaziZa (Sifra_TipC, Sif_GrOrg, Sifra_OE) VALUES ('94', NULL, 94);
INSERT INTO PerCenCeni (Sifra_TipC, Datum_Od, Datum_Do, Sifra_Art, Cena, Sifra_OE, NabCena)
VALUES ('94', '2026-01-01 00:00:00', '2026-12-31 00:00:00', '940001', 72.5, NULL, 0);
INSERT INTO Drugo1 (Sifra_1, Ime_1) VALUES (94, 'Oznaka1 94');
