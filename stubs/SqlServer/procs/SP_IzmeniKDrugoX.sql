-- Stand-in for SQL Server: procedure SP_IzmeniKDrugoX @Sifra, @Ime, @BrojKD: a client mark renamed.
UPDATE [KDrugo{@BrojKD}] SET [Ime_{@BrojKD}K] = @Ime WHERE [Sifra_{@BrojKD}K] = @Sifra;
