-- Stand-in for SQL Server: procedure SP_ZacuvajCRRKodovi (BazaCRRKodovi, a-crrkodovi): a new black code.
INSERT INTO CRRKodovi (Sifra_Crr, ImeCrr, Tip_Crr, Nivo_Crr) VALUES (@Sifra_Crr, @ImeCrr, @Tip_Crr, @Nivo_Crr);
