-- Stand-in for SQL Server: procedure sp_RabNalDokBezPolupr_Zap @Sifra_OERab, @Broj_RabN, @Tip_RabStav,
-- @DajKarakteristiki, @BrRedici OUTPUT (IzvMater.PecRabNalZap: a subreport of a-zprerab's print with
-- Konfig rabnal_gen_zap D): the items of processing record @Sifra_OERab / @Broj_RabN's documents of
-- kind @Tip_RabStav that are not semi-products (DokRabNal.PoluprDali not D), and how many rows they
-- are. The print asks for kind 'X', which none of the program's links of a document stores (T, P, V,
-- I, F), so it finds none.
DROP TABLE IF EXISTS temp.RabNalZapBezPolupr;
CREATE TEMP TABLE RabNalZapBezPolupr AS
SELECT r.Sifra_oeRab AS Sifra_OERab, r.Broj_RabN, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok,
       d.Datum_dok AS Datum_Dok, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.DokCena, s.Kolic * s.DokCena AS Iznos
FROM RabNal_Zap r
JOIN DokRabNal dr ON dr.RabnalID_Zap = r.RabNalID AND IFNULL(dr.Tip_RabStav, 'T') = @Tip_RabStav AND IFNULL(dr.PoluprDali, 'N') <> 'D'
JOIN Dokr d ON d.DokrID = dr.DokrID
JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN;
SELECT * FROM temp.RabNalZapBezPolupr ORDER BY Sifra_Dok, Broj_Dok, RBr;
SELECT COUNT(*) AS BrRedici FROM temp.RabNalZapBezPolupr;
