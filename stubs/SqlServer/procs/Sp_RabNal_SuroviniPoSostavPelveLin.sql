-- Stand-in for SQL Server: procedure Sp_RabNal_SuroviniPoSostavPelveLin @Sifra_OERab, @Broj_RabN,
-- @Sifra_OERab2, @Grupiran (IzvMater.SurovZaRabNal with Konfig daliboivel D: a-pec_rabnal "potrebni
-- surovini"): the raw materials work order @Sifra_OERab / @Broj_RabN needs: each of its colour and
-- size lines (StaRabNalPelveLin) times the bill of material of its article and colour
-- (SostavPelveLin, quantity a piece), summed by material and material colour (by material alone with
-- @Grupiran D), with the material's purchase price (KatArt.Nabavna), the value, and the stock in unit
-- @Sifra_OERab2 (receipts less issues of its material documents).
SELECT t.Sifra_Sur AS Sifra_Art, k.ImeArt, k.EdMera, t.Sifra_Boja_Sur AS Sifra_Boja, b.ImeBoja, t.Oznaka_Boja,
    t.Kolic, IFNULL(k.Nabavna, 0) AS Cena, ROUND(t.Kolic * IFNULL(k.Nabavna, 0), 2) AS Iznos,
    (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
     WHERE s.Sifra_Art = t.Sifra_Sur AND s.Sifra_OE = @Sifra_OERab2) AS Zaliha
FROM (SELECT c.Sifra_Sur, CASE WHEN @Grupiran = 'D' THEN NULL ELSE c.Sifra_Boja_Sur END AS Sifra_Boja_Sur,
             CASE WHEN @Grupiran = 'D' THEN NULL ELSE MAX(c.Oznaka_Boja) END AS Oznaka_Boja, SUM(l.Kolic * c.Kolic) AS Kolic
      FROM RabNal r JOIN StaRabNal st ON st.RabNalID = r.RabNalID JOIN StaRabNalPelveLin l ON l.SRNID = st.SRNID
      JOIN SostavPelveLin c ON c.Sifra_Art = st.Sifra_Art AND c.Sifra_Boja = l.Sifra_Boja
      WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
      GROUP BY c.Sifra_Sur, CASE WHEN @Grupiran = 'D' THEN NULL ELSE c.Sifra_Boja_Sur END) t
LEFT JOIN KatArt k ON k.Sifra_Art = t.Sifra_Sur LEFT JOIN Boja b ON b.Sifra_Boja = t.Sifra_Boja_Sur
ORDER BY t.Sifra_Sur, t.Sifra_Boja_Sur;
