-- Stand-in for SQL Server: procedure Sp_RabNal_SuroviniPoSostav, the raw materials a work order needs
-- (a-pec_rabnal, "potrebni surovini", IzvMater.SurovZaRabNal): for each product of order
-- @Sifra_OERab/@Broj_RabN (StaRabNal) its bill of material (Sostav: quantity per Za_Kolku pieces)
-- times the ordered quantity, summed by material, with the material's price and the stock in unit
-- @Sifra_OERab2 when given (receipts less issues of its material documents). @KontrSer (a recipe
-- mark) and @Sif_GrOrg (a group of units) are not applied.
SELECT t.Sifra_Sur AS Sifra_Art, k.ImeArt, k.EdMera, t.Kolic, t.Cena, ROUND(t.Kolic * t.Cena, 2) AS Iznos,
    (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
     WHERE s.Sifra_OE = @Sifra_OERab2 AND s.Sifra_Art = t.Sifra_Sur) AS Zaliha
FROM (SELECT c.Sifra_Sur, SUM(st.Kolic * c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1)) AS Kolic, MAX(c.Cena) AS Cena
      FROM RabNal r JOIN StaRabNal st ON st.RabNalID = r.RabNalID JOIN Sostav c ON c.Sifra_Art = st.Sifra_Art
      WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
      GROUP BY c.Sifra_Sur) t
LEFT JOIN KatArt k ON k.Sifra_Art = t.Sifra_Sur
ORDER BY t.Sifra_Sur;
