-- Stand-in for SQL Server: procedure arh_PodigniArhDok_OdCFMA @Sifra_oe, @Sifra_Dok, @Broj_Dok
-- (UnvArhDok.PodigniArhivskiDokument; the financial and material document lists' "archived
-- document" with Konfig ArhivaSoCFMA): the archived files of that document (ArhDokCFMA), each its
-- file name and contents, in order.
SELECT PatekaDoc, SlikaDoc FROM ArhDokCFMA
WHERE Sifra_OE = CAST(@Sifra_oe AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = CAST(@Broj_Dok AS INTEGER)
ORDER BY Rbr;
