-- Stand-in for SQL Server: procedure sp_ZacuvajRazlFix, a change of an article's fixed price kept
-- in RazlFix (a-cengrorg1, BazaCenGrOrg1.DodatnoNov: type @Tip, old and new price, the day; the
-- group of units @Sif_GrOrg is not kept there).
INSERT INTO RazlFix (Sifra_Art, Datum_VaziOd, TIP, Stara_Cena, Nova_Cena, SmeniTekCena)
VALUES (@Sifra_Art, datetime(@Datum), @Tip, @Stara_Cena, @Nova_Cena, 'N');
