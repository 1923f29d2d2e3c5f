-- Stand-in for SQL Server: procedure SP_Daj_Spored_KontrSerExt @Sifra_Art, @KontrSerExt
-- (BazaKatSerKlas.PodigniSporedKontrSerExt, the serial numbers' dialog of a-matdok with Konfig
-- matdoksoserbr D: a chassis number typed is looked up): the article's serial number with that
-- chassis number, its article's and colour's names.
SELECT k.Sifra_Art, a.ImeArt, k.KontrSer, k.KontrSerExt, k.AltKontrSer, k.GodProiz, k.Opis, k.Sifra_3, d.Ime_3, k.Masa_Kgr, k.Sila_KW
FROM KatSerKlas k LEFT JOIN KatArt a ON a.Sifra_Art = k.Sifra_Art LEFT JOIN Drugo3 d ON d.Sifra_3 = k.Sifra_3
WHERE k.Sifra_Art = @Sifra_Art AND k.KontrSerExt = @KontrSerExt
ORDER BY k.KontrSer;
