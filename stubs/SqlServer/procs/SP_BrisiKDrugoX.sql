-- Stand-in for SQL Server: procedure SP_BrisiKDrugoX @Sifra, @BrojKD: deletes a client mark.
DELETE FROM [KDrugo{@BrojKD}] WHERE [Sifra_{@BrojKD}K] = @Sifra;
