-- Stand-in for SQL Server: procedure sp_PodigniStavr_DokrIDArt (a-magstavr with Konfig
-- MagSt_VoStavr_TipD, a document of those types saved: MaskMagStavr.ImaOdStavr): the prices, tariff,
-- cost and supplier of article @Sifra_Art's first item of the material document @DokrID, which its
-- items from the warehouse items keep.
SELECT DokCena, DanDokCena, MagCena, DanMagCena, PTar, POsn, Tros, Dobav, KontrSer
FROM Stavr WHERE DokrID = @DokrID AND Sifra_Art = @Sifra_Art ORDER BY RBr LIMIT 1;
