-- Stand-in for SQL Server: procedure SP_Daj_KatSerKlas_Od_BiloKade @Sifra_Art, @Kolku
-- (NorrelorKatSerBrKlas.OdberiSerBr, F12 on a service order's serial number with Konfig
-- matdoksoserbr D): every serial number the article has, wherever it is now, lowest first, at
-- most @Kolku.
SELECT k.KontrSer, a.ImeArt, k.KontrSerExt, k.AltKontrSer, k.GodProiz, k.Opis, k.Sifra_3, d.Ime_3, k.Masa_Kgr, k.Sila_KW
FROM KatSerKlas k LEFT JOIN KatArt a ON a.Sifra_Art = k.Sifra_Art LEFT JOIN Drugo3 d ON d.Sifra_3 = k.Sifra_3
WHERE k.Sifra_Art = @Sifra_Art
ORDER BY k.KontrSer
LIMIT @Kolku;
