-- Stand-in for SQL Server: procedure sp_Analitika_PlanCeni, the planned price lists of a unit
-- (through its groups, SGrOrg) or of a group (@Koi_OE) one price at a time, with the article's
-- previous planned price and the change (a-anal_plancen, IzvMater.AnalPlanC): @IzmNaDatum 'D' only
-- the lists starting on @Datum, otherwise every list up to @Datum.
SELECT c.Sif_GrOrg, c.Vazi_Od, c.Sifra_Art, a.ImeArt, c.Cena,
       (SELECT p.Cena FROM CeniPlanski p WHERE p.Sif_GrOrg = c.Sif_GrOrg AND p.Sifra_Art = c.Sifra_Art AND date(p.Vazi_Od) < date(c.Vazi_Od)
        ORDER BY p.Vazi_Od DESC LIMIT 1) AS PretCena,
       c.Cena - IFNULL((SELECT p.Cena FROM CeniPlanski p WHERE p.Sif_GrOrg = c.Sif_GrOrg AND p.Sifra_Art = c.Sifra_Art AND date(p.Vazi_Od) < date(c.Vazi_Od)
        ORDER BY p.Vazi_Od DESC LIMIT 1), 0) AS Razlika
FROM CeniPlanski c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE (@Koi_OE IS NULL OR c.Sif_GrOrg = @Koi_OE)
  AND (@Sifra_OE IS NULL OR c.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = @Sifra_OE))
  AND (@Sifra_Art_Od IS NULL OR c.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR c.Sifra_Art <= @Sifra_Art_Do)
  AND CASE WHEN @IzmNaDatum = 'D' THEN date(c.Vazi_Od) = date(@Datum) ELSE date(c.Vazi_Od) <= date(@Datum) END
ORDER BY c.Sif_GrOrg, c.Sifra_Art, c.Vazi_Od;
