-- Stand-in for SQL Server: procedure sp_RabNalDok_LotBroevi @Sifra_OERab, @Broj_RabN, @Tip_RabStav,
-- @KolkuZapisi OUTPUT (IzvMater.PecRabNal, the print of a work order: a-pec_rabnal,
-- a-servis_rn_pecat): the lots of the items of the order's documents of kind @Tip_RabStav (T its
-- requisitions, P its receipts; the documents as sp_RabNalDok takes them), the quantity of each
-- article by lot, and how many such rows there are.
DROP TABLE IF EXISTS temp.RabNalLotovi;
CREATE TEMP TABLE RabNalLotovi AS
SELECT s.Sifra_Art, a.ImeArt, a.EdMera, s.LotBr, SUM(s.Kolic) AS Kolic
FROM RabNal r JOIN Stavr s ON s.DokrID IN (SELECT DokrID FROM DokRabNal WHERE RabNalID = r.RabNalID AND IFNULL(Tip_RabStav, 'T') = @Tip_RabStav)
    OR (@Tip_RabStav = 'T' AND EXISTS (SELECT 1 FROM Konfig c WHERE s.Sifra_OE = c.proiz_org_trosok AND s.Sifra_Dok = c.proiz_tipd_trosok
        AND s.Broj_Dok = r.Broj_RabN AND r.Sifra_oeRab = c.proiz_org_trosok))
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN AND TRIM(IFNULL(s.LotBr, '')) <> ''
GROUP BY s.Sifra_Art, a.ImeArt, a.EdMera, s.LotBr;
SELECT * FROM temp.RabNalLotovi ORDER BY Sifra_Art, LotBr;
SELECT COUNT(*) AS KolkuZapisi FROM temp.RabNalLotovi;
