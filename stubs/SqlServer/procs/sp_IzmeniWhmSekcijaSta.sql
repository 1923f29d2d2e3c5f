-- Stand-in for SQL Server: procedure sp_IzmeniWhmSekcijaSta, a changed row of the a-sekkonf grid.
UPDATE WhmSekcija SET Solsalix_Ime = @Solsalix_Ime, Solsalix_BarKod = @Solsalix_BarKod
WHERE Sifra_Oe = @Sifra_Oe AND Solsalix_ID = @Solsalix_ID;
