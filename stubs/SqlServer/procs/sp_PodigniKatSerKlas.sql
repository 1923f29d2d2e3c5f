-- Stand-in for SQL Server: procedure sp_PodigniKatSerKlas @Sifra_Art, @KontrSer (BazaKatSerKlas,
-- a-matdok with Konfig matdoksoserbr D: a serial number taken again from a document's warehouse
-- items): the article's serial number row, its colour's name (Drugo3) as Ime_3.
SELECT k.Sifra_Art, k.KontrSer, k.KontrSerExt, k.AltKontrSer, k.Opis, k.GodProiz, k.Sifra_3, d.Ime_3, k.Masa_Kgr, k.Sila_KW
FROM KatSerKlas k LEFT JOIN Drugo3 d ON d.Sifra_3 = k.Sifra_3
WHERE k.Sifra_Art = @Sifra_Art AND k.KontrSer = @KontrSer;
