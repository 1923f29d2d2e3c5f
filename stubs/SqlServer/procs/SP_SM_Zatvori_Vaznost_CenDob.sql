-- Stand-in for SQL Server: procedure SP_SM_Zatvori_Vaznost_CenDob, an overlapped price list of the
-- supplier closed on @StaviDatum (a-sm-cendob, BazaTenokSMCenDob.ZatvoriCenDoDatum).
UPDATE SMCenDob SET Vazi_Do = @StaviDatum WHERE SMCenDobID = @SMCenDobID AND Sifra_Kup = @Sifra_Kup;
