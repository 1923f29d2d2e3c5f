-- Stand-in for SQL Server: procedure sp_SM_BrisiSMCenDob_Sta, the group rows of a supplier's price
-- list before they are written again (a-sm-cendob, BazaTenokSMCenDob.BrisiPoPresmGrupi).
DELETE FROM SMCenDob_Sta WHERE SMCenDobID = @SMCenDobID AND Sifra_Kup = @Sifra_Kup;
