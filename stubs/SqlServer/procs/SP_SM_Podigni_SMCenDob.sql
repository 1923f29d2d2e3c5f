-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenDob, a supplier's price lists, the newest
-- first (a-sm-cendob, BazaTenokSMCenDob.PodigniCenGlava).
SELECT SMCenDobID AS SmCenDobId, Sifra_Kup, SMCenDob_Ime AS SmCenDob_Ime, Vazi_Od, Vazi_Do, Rok_Plak, TipRedAkc, Aktiven AS SmCenDobAktiven
FROM SMCenDob WHERE Sifra_Kup = @Sifra_Kup ORDER BY Vazi_Od DESC, SMCenDobID DESC;
