-- Stand-in for SQL Server: procedure sp_PodigniKatSpecPakZaArt, the packaging components of an
-- article with their material's name (a-def-mat-pak, BazaKatSpecPakuv); no row is no packaging.
SELECT p.Sifra_Art, p.Opis_Komp, p.Tezina, p.Vid_Pakuv, p.Sifra_TipMat, t.ImeTipMat, p.Datum
FROM KatSpecPakuv p LEFT JOIN KatSpecTipMat t ON t.Sifra_TipMat = p.Sifra_TipMat
WHERE p.Sifra_Art = @Sifra_art ORDER BY p.rowid;
