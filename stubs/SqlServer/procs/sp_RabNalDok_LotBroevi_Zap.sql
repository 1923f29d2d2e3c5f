-- Stand-in for SQL Server: procedure sp_RabNalDok_LotBroevi_Zap @Sifra_OERab, @Broj_RabN, @Tip_RabStav,
-- @KolkuZapisi OUTPUT (IzvMater.PecRabNalZap: a-zprerab's print with Konfig rabnal_gen_zap D): the
-- lots of the items of processing record @Sifra_OERab / @Broj_RabN's documents of kind @Tip_RabStav
-- (RabNal_Zap, its documents as sp_RabNalDok_Zap takes them), the quantity of each article by lot,
-- and how many such rows there are.
DROP TABLE IF EXISTS temp.RabNalZapLotovi;
CREATE TEMP TABLE RabNalZapLotovi AS
SELECT s.Sifra_Art, a.ImeArt, a.EdMera, s.LotBr, SUM(s.Kolic) AS Kolic
FROM RabNal_Zap r
JOIN DokRabNal dr ON dr.RabnalID_Zap = r.RabNalID AND IFNULL(dr.Tip_RabStav, 'T') = @Tip_RabStav
JOIN Stavr s ON s.DokrID = dr.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN AND TRIM(IFNULL(s.LotBr, '')) <> ''
GROUP BY s.Sifra_Art, a.ImeArt, a.EdMera, s.LotBr;
SELECT * FROM temp.RabNalZapLotovi ORDER BY Sifra_Art, LotBr;
SELECT COUNT(*) AS KolkuZapisi FROM temp.RabNalZapLotovi;
