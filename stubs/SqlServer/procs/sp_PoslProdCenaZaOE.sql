-- Stand-in for SQL Server: procedure sp_PoslProdCenaZaOE @Sifra_OEPrim, @Sifra_Oe, @Sifra_Art,
-- @VratiCenaSoDan (UnvMater.NajdiPoslProdCenaZaOrg; a-dgen's items, maskDGen, a transfer to another
-- unit): the price of the latest item of article @Sifra_Art that unit @Sifra_Oe (or any) sent to
-- unit @Sifra_OEPrim (Dokr.Sifra_Prim, the item going out), with tax when @VratiCenaSoDan is D;
-- 0 when none.
SELECT COALESCE((SELECT CASE WHEN @VratiCenaSoDan = 'D' AND COALESCE(s.DanDokCena, 'N') <> 'D' THEN ROUND(s.DokCena * (1 + s.POsn / 100.0), 4)
                             WHEN COALESCE(@VratiCenaSoDan, 'N') <> 'D' AND s.DanDokCena = 'D' THEN ROUND(s.DokCena / (1 + s.POsn / 100.0), 4)
                             ELSE s.DokCena END
                 FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
                 WHERE d.Sifra_Prim = CAST(@Sifra_OEPrim AS INTEGER) AND s.Sifra_Art = @Sifra_Art AND s.VlIzl = 'I'
                   AND (@Sifra_Oe IS NULL OR d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER))
                 ORDER BY s.Datum_Dok DESC, s.DokrID DESC LIMIT 1), 0) AS Cena;
