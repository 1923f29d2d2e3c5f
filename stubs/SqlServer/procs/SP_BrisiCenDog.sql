-- Stand-in for SQL Server: procedure SP_BrisiCenDog, a contract price list's header (its articles
-- go first with sp_BrisiCenDogSta).
DELETE FROM CenDog WHERE Sifra_Kup = @Sifra_Kup AND TipKup = @TipKup AND DogBr = @DogBr;
