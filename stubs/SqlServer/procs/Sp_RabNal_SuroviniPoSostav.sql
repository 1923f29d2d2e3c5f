-- Stand-in for SQL Server: procedure Sp_RabNal_SuroviniPoSostav, the raw materials a work order needs
-- (a-pec_rabnal, "potrebni surovini", IzvMater.SurovZaRabNal): for each product of order
-- @Sifra_OERab/@Broj_RabN (StaRabNal) its bill of material times the ordered quantity, summed by
-- material, with the material's price and the stock in unit @Sifra_OERab2 and in the member units
-- of the group @Sif_GrOrg (SGrOrg) when given (receipts less issues of their material documents).
-- The bill of material is the product's Sostav (quantity per Za_Kolku pieces), or with @KontrSer
-- that recipe's (SostavKontr) for the products that have it.
SELECT t.Sifra_Sur AS Sifra_Art, k.ImeArt, k.EdMera, t.Kolic, t.Cena, ROUND(t.Kolic * t.Cena, 2) AS Iznos,
    (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
     WHERE s.Sifra_Art = t.Sifra_Sur AND (s.Sifra_OE = @Sifra_OERab2
       OR s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Sif_GrOrg))) AS Zaliha
FROM (SELECT c.Sifra_Sur, SUM(c.Kolic) AS Kolic, MAX(c.Cena) AS Cena
      FROM (SELECT st.Sifra_Art, c.Sifra_Sur, st.Kolic * c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1) AS Kolic, c.Cena
            FROM RabNal r JOIN StaRabNal st ON st.RabNalID = r.RabNalID JOIN Sostav c ON c.Sifra_Art = st.Sifra_Art
            WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN
              AND NOT EXISTS (SELECT 1 FROM SostavKontr x WHERE x.Sifra_Art = st.Sifra_Art AND x.KontrSer = @KontrSer)
            UNION ALL
            SELECT st.Sifra_Art, x.Sifra_Sur, st.Kolic * x.Ima_Kolic / IFNULL(NULLIF(x.Za_Kolku, 0), 1),
                   IFNULL((SELECT MAX(c.Cena) FROM Sostav c WHERE c.Sifra_Art = x.Sifra_Art AND c.Sifra_Sur = x.Sifra_Sur),
                          (SELECT a.Nabavna FROM KatArt a WHERE a.Sifra_Art = x.Sifra_Sur))
            FROM RabNal r JOIN StaRabNal st ON st.RabNalID = r.RabNalID JOIN SostavKontr x ON x.Sifra_Art = st.Sifra_Art
            WHERE r.Sifra_oeRab = @Sifra_OERab AND r.Broj_RabN = @Broj_RabN AND x.KontrSer = @KontrSer) c
      GROUP BY c.Sifra_Sur) t
LEFT JOIN KatArt k ON k.Sifra_Art = t.Sifra_Sur
ORDER BY t.Sifra_Sur;
