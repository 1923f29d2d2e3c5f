-- Stand-in for SQL Server: procedure sp_RabNal_Ceni (a-ceni_otst): the deviation of the price the
-- products of a work order were taken in at from what they cost: per work order of unit @Sifra_OE
-- closed in the period (numbers @Broj_RabN_Od..@Broj_RabN_Do, product @Sifra_Art; NULL: any), the
-- products received (DokRabNal 'P') with their price, the value of all materials issued to the
-- order ('T') spread over them by quantity, and the difference per unit; the products' marks
-- @Drugo1..@Drugo7 (KatArt.Drugo1..7) filter. Named only: @DaliTezina (D: the box "show weight"), which the
-- caller also hands to the layout as its own flag; the rows stay the order's quantities and prices.
SELECT x.*, ROUND(x.Cena - x.CenaPresm, 4) AS Razlika,
    CASE WHEN x.CenaPresm = 0 THEN 0 ELSE ROUND((x.Cena - x.CenaPresm) * 100.0 / x.CenaPresm, 2) END AS ProcRazlika
FROM (SELECT r.Sifra_oeRab, r.Broj_RabN, date(r.Datum_Zatv) AS Datum_Zatv, s.Sifra_Art, a.ImeArt, a.EdMera, SUM(s.Kolic) AS Kolic,
        ROUND(SUM(s.Kolic * s.Cena) / SUM(s.Kolic), 4) AS Cena,
        ROUND((SELECT SUM(t.Kolic * t.Cena) FROM DokRabNal l2 JOIN Stavr t ON t.DokrID = l2.DokrID WHERE l2.RabNalID = r.RabNalID AND l2.Tip_RabStav = 'T')
            / (SELECT SUM(p.Kolic) FROM DokRabNal l3 JOIN Stavr p ON p.DokrID = l3.DokrID WHERE l3.RabNalID = r.RabNalID AND l3.Tip_RabStav = 'P'), 4) AS CenaPresm
    FROM RabNal r JOIN DokRabNal l ON l.RabNalID = r.RabNalID AND l.Tip_RabStav = 'P' JOIN Stavr s ON s.DokrID = l.DokrID
        LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
    WHERE r.Datum_Zatv IS NOT NULL AND (@Sifra_OE IS NULL OR r.Sifra_oeRab = @Sifra_OE) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
      AND (@Datum_Zatv_Od IS NULL OR date(r.Datum_Zatv) >= date(@Datum_Zatv_Od)) AND (@Datum_Zatv_Do IS NULL OR date(r.Datum_Zatv) <= date(@Datum_Zatv_Do))
      AND (@Broj_RabN_Od IS NULL OR r.Broj_RabN >= @Broj_RabN_Od) AND (@Broj_RabN_Do IS NULL OR r.Broj_RabN <= @Broj_RabN_Do)
      AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
      AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
      AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
    GROUP BY r.RabNalID, s.Sifra_Art) x
ORDER BY x.Sifra_oeRab, x.Broj_RabN, x.Sifra_Art;
