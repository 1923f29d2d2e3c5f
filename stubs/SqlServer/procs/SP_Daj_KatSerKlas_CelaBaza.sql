-- Stand-in for SQL Server: procedure SP_Daj_KatSerKlas_CelaBaza @Kolku
-- (NorrelorKatSerBrKlas.OdberiSerBr_i_Art, F12 on a service order's serial number without a
-- product, Konfig matdoksoserbr D): every serial number of every article, with the article, at
-- most @Kolku.
SELECT k.KontrSer, k.Sifra_Art, a.ImeArt, k.KontrSerExt, k.AltKontrSer, k.GodProiz, k.Opis, k.Sifra_3, d.Ime_3, k.Masa_Kgr, k.Sila_KW
FROM KatSerKlas k LEFT JOIN KatArt a ON a.Sifra_Art = k.Sifra_Art LEFT JOIN Drugo3 d ON d.Sifra_3 = k.Sifra_3
ORDER BY k.Sifra_Art, k.KontrSer
LIMIT @Kolku;
