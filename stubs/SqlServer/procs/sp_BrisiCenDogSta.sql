-- Stand-in for SQL Server: procedure sp_BrisiCenDogSta, all articles of a contract price list (a
-- change deletes them and writes the grid again).
DELETE FROM CenDogSta WHERE Sifra_Kup = @Sifra_Kup AND TipKup = @TipKup AND DogBr = @DogBr;
