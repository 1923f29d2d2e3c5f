-- Stand-in for SQL Server: procedure sp_PreglPlanCeni, the planned prices of a unit (through its
-- groups, SGrOrg) or of a group (@Koi_OE) (a-pregceniplan, IzvMater.PregPlanC): @IzmNaDatum 'D'
-- the lists starting on @Datum, otherwise each article's latest price valid on @Datum; with the
-- article's tax when @SoDanok = 'D'; @Podred A by name, otherwise by code.
-- @SamoPoslCena changes nothing: the screen always sends 'N'; which prices show is @IzmNaDatum's choice.
SELECT c.Sif_GrOrg, g.Ime_GrOrg, c.Vazi_Od, c.Sifra_Art, a.ImeArt, a.EdMera,
       CASE WHEN @SoDanok = 'D' THEN ROUND(c.Cena * (1 + IFNULL(t.ProcOsn, 0) / 100.0), 2) ELSE c.Cena END AS Cena, c.DanCena
FROM CeniPlanski c JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE (@Koi_OE IS NULL OR c.Sif_GrOrg = @Koi_OE)
  AND (@Sifra_OE IS NULL OR c.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = @Sifra_OE))
  AND (@Sifra_Art_Od IS NULL OR c.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR c.Sifra_Art <= @Sifra_Art_Do)
  AND CASE WHEN @IzmNaDatum = 'D' THEN date(c.Vazi_Od) = date(@Datum)
           ELSE date(c.Vazi_Od) = (SELECT MAX(date(c2.Vazi_Od)) FROM CeniPlanski c2
                                   WHERE c2.Sif_GrOrg = c.Sif_GrOrg AND c2.Sifra_Art = c.Sifra_Art AND date(c2.Vazi_Od) <= date(@Datum)) END
ORDER BY c.Sif_GrOrg, CASE WHEN @Podred = 'A' THEN a.ImeArt ELSE c.Sifra_Art END;
