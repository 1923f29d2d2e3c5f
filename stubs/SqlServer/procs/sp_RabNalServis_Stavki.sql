-- Stand-in for SQL Server: procedure sp_RabNalServis_Stavki @Sifra_OeRab, @Broj_RabN, @Iznos OUTPUT,
-- @Tip_RabNal OUTPUT (IzvMater.ZalArtSoTeziniPecRabNLogo.vb PecRabNLogo: a-pec_rabnal / a-servis_rn_pecat with Konfig
-- CijRabNal set, the work order on the firm's own form): the items of the documents linked to work
-- order @Sifra_OeRab / @Broj_RabN (DokRabNal → Stavr), one row each with its value, and as outputs the
-- order's total and its type (RabNal.Tip_RabNal).
SELECT r.Sifra_oeRab AS Sifra_OERab, r.Broj_RabN, s.Sifra_OE, s.Sifra_Dok, s.Broj_Dok, s.Datum_Dok, s.RBr,
       s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.DokCena, ROUND(s.Kolic * s.DokCena, 2) AS Iznos_Stavka, s.KontrSer,
       (SELECT ROUND(SUM(s2.Kolic * s2.DokCena), 2) FROM Stavr s2 JOIN DokRabNal d2 ON d2.DokrID = s2.DokrID WHERE d2.RabNalID = r.RabNalID) AS Iznos,
       IFNULL(r.Tip_RabNal, '') AS Tip_RabNal
FROM RabNal r
JOIN DokRabNal d ON d.RabNalID = r.RabNalID
JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE r.Sifra_oeRab = @Sifra_OeRab AND r.Broj_RabN = @Broj_RabN
ORDER BY s.Sifra_Dok, s.Broj_Dok, s.RBr;
