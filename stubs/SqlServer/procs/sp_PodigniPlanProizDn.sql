-- Stand-in for SQL Server: procedure sp_PodigniPlanProizDn @Sifra_Oe, @Datum_Od, @Datum_Do
-- (BazaPlanProizDn.ParamPodigni and PodigniDodatno, a-planproizdn): the unit's plan rows dated
-- within the range, by date and shift, with the shift's and the article's names; none when the
-- unit has no plan there (a new plan).
SELECT p.Sifra_Oe, p.Datum_Pl, p.Sifra_Smena, COALESCE(s.Ime_Smena, '') AS Ime_Smena, p.Sifra_Art,
       COALESCE(k.ImeArt, '') AS ImeArt, p.Kolicina
FROM PlanProizDn p LEFT JOIN Smeni s ON s.Sifra_Smena = p.Sifra_Smena LEFT JOIN KatArt k ON k.Sifra_Art = p.Sifra_Art
WHERE p.Sifra_Oe = @Sifra_Oe AND p.Datum_Pl >= date(@Datum_Od) AND p.Datum_Pl <= date(@Datum_Do)
ORDER BY p.Datum_Pl, p.Sifra_Smena, p.rowid;
