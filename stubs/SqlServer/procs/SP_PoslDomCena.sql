-- Stand-in for SQL Server: procedure SP_PoslDomCena @Sifra_Art, @Sifra_Oe, @DokCena OUTPUT,
-- @DanDokCena OUTPUT (UnvMater.NajdiPoslDomCena; a-matdok's items of a receipt with Konfig
-- Dom_Kalk_PoslNab D or P: the last domestic purchase price is proposed): the price of the latest
-- receipt item of article @Sifra_Art into unit @Sifra_Oe on a document in the home currency
-- (Dokr.KojaVal empty or MKD), and whether it holds tax (Stavr.DanDokCena 'D' or 'N');
-- 0 and 'N' when none.
SELECT COALESCE((SELECT s.DokCena FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
                 WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.Sifra_Art = @Sifra_Art AND s.VlIzl = 'V'
                   AND d.Sifra_Za = '2' AND COALESCE(d.KojaVal, '') IN ('', 'MKD')
                 ORDER BY s.Datum_Dok DESC, s.DokrID DESC LIMIT 1), 0) AS DokCena,
       COALESCE((SELECT CASE WHEN s.DanDokCena = 'D' THEN 'D' ELSE 'N' END FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
                 WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.Sifra_Art = @Sifra_Art AND s.VlIzl = 'V'
                   AND d.Sifra_Za = '2' AND COALESCE(d.KojaVal, '') IN ('', 'MKD')
                 ORDER BY s.Datum_Dok DESC, s.DokrID DESC LIMIT 1), 'N') AS DanDokCena;
