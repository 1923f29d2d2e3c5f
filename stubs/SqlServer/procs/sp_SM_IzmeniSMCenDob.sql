-- Stand-in for SQL Server: procedure sp_SM_IzmeniSMCenDob, a supplier's price list header changed
-- (a-sm-cendob, BazaTenokSMCenDob.IzmeniCenGlava).
UPDATE SMCenDob SET SMCenDob_Ime = @SMCenDob_Ime, Vazi_Od = @Vazi_Od, Vazi_Do = @Vazi_Do, Rok_Plak = @Rok_Plak,
    TipRedAkc = @TipRedAkc, Aktiven = @Aktiven
WHERE SMCenDobID = @SMCenDobID AND Sifra_Kup = @Sifra_Kup;
