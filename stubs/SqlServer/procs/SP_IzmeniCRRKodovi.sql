-- Stand-in for SQL Server: procedure SP_IzmeniCRRKodovi (BazaCRRKodovi, a-crrkodovi): a changed black code.
UPDATE CRRKodovi SET ImeCrr = @ImeCrr, Tip_Crr = @Tip_Crr, Nivo_Crr = @Nivo_Crr WHERE Sifra_Crr = @Sifra_Crr;
