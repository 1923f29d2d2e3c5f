-- Stand-in for SQL Server: procedure sp_BrisiPlanProizDn @Sifra_Oe, @Datum_Od, @Datum_Do
-- (BazaPlanProizDn.ParamBrisi and DodatnoBrisi, a-planproizdn: delete, and before a changed plan
-- is written again): removes the unit's plan rows dated within the range.
DELETE FROM PlanProizDn WHERE Sifra_Oe = @Sifra_Oe AND Datum_Pl >= date(@Datum_Od) AND Datum_Pl <= date(@Datum_Do);
