-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenDob_1, one price list of a supplier by its
-- id (a-sm-cendob, BazaTenokSMCenDob).
SELECT SMCenDobID AS SmCenDobId, Sifra_Kup, SMCenDob_Ime AS SmCenDob_Ime, Vazi_Od, Vazi_Do, Rok_Plak, TipRedAkc, Aktiven AS SmCenDobAktiven
FROM SMCenDob WHERE Sifra_Kup = @Sifra_Kup AND SMCenDobID = @SmCenDobId;
