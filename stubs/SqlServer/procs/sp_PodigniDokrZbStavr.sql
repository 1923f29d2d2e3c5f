-- Stand-in for SQL Server: procedure sp_PodigniDokrZbStavr @Sifra_OE, @Sifra_Dok, @Broj_Dok
-- (BazaDokrZb.PodigniStavkiStavr, a-matdok "Prevzemi" of a collective document, a type with
-- Dali_Accru D; MaskDokrOdobr): the items (Stavr) of the documents the collective document gathers
-- (DokrZbSta), in their order, with the article's name, unit and kind.
SELECT s.Sifra_Art, s.Kolic, s.DokCena, s.MagCena, s.NabCena, s.POsn, s.POsnPren, s.PTar, s.Uces, s.DanDokCena, s.DanMagCena,
       s.CenaIznos, s.Kod_Danok, s.Tros, s.KontrSer, s.Dobav, s.Alt_Kolic, k.ImeArt, s.ImeMat, s.EdMera, k.EdMera AS SEdMera,
       IFNULL(k.SMatUsl, 'M') AS SMatUsl
FROM DokrZbSta z JOIN Stavr s ON s.DokrID = z.DokrID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE z.Sifra_OE = CAST(@Sifra_OE AS INT) AND z.Sifra_Dok = CAST(@Sifra_Dok AS INT) AND z.Broj_Dok = @Broj_Dok
ORDER BY z.Rbr, s.RBr;
