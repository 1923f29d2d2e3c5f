-- Stand-in for SQL Server: procedure sp_PodigniCenDog, a contract price list's header by its key.
SELECT * FROM CenDog WHERE Sifra_Kup = @Sifra_Kup AND TipKup = @TipKup AND DogBr = @DogBr;
