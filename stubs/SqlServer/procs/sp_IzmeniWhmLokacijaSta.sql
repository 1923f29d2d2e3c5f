-- Stand-in for SQL Server: procedure sp_IzmeniWhmLokacijaSta, a changed row of the a-lokkonf grid.
UPDATE WhmLokacija SET Solsalix_ID = @Solsalix_Id, Lokac_Ime = @Lokac_Ime, Lokac_BarKod = @Lokac_BarKod
WHERE Sifra_Oe = @Sifra_Oe AND Lokac_ID = @Lokac_ID;
