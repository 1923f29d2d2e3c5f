-- Stand-in for SQL Server: procedure sp_IzmeniStavrProcRand, the yield % of an article delivered on
-- a day (ObrVlezPoRandeman.IzvrsiObrabotka, @Proc_Rand times 100): stored on its issue items of
-- that day in the units of plant @Sif_GrOrg.
UPDATE Stavr SET Proc_Rand = @Proc_Rand
WHERE Sifra_Art = @Sifra_Art AND VlIzl = 'I' AND date(Datum_Dok) = date(@Datum)
  AND Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Sif_GrOrg);
