-- Stand-in for SQL Server: procedure sp_ZacuvajPlanProizDn @Sifra_Oe, @Datum_Pl, @Sifra_Smena,
-- @Sifra_Art, @Kolicina (BazaPlanProizDn.DodatnoNov, a-planproizdn): one plan row of the unit.
INSERT INTO PlanProizDn (Sifra_Oe, Datum_Pl, Sifra_Smena, Sifra_Art, Kolicina)
VALUES (@Sifra_Oe, date(@Datum_Pl), @Sifra_Smena, @Sifra_Art, @Kolicina);
