-- Stand-in for SQL Server: procedure SP_Daj_Spored_KontrSer_SiteArt @KontrSer
-- (BazaKatSerKlas.PodigniSporedKontrSer_SiteArt, a service order's serial number chosen with F12
-- without a product, Konfig matdoksoserbr D): the serial number of whichever article has it, with
-- its article's and colour's names.
SELECT k.Sifra_Art, a.ImeArt, k.KontrSer, k.KontrSerExt, k.AltKontrSer, k.GodProiz, k.Opis, k.Sifra_3, d.Ime_3, k.Masa_Kgr, k.Sila_KW
FROM KatSerKlas k LEFT JOIN KatArt a ON a.Sifra_Art = k.Sifra_Art LEFT JOIN Drugo3 d ON d.Sifra_3 = k.Sifra_3
WHERE k.KontrSer = @KontrSer
ORDER BY k.Sifra_Art;
