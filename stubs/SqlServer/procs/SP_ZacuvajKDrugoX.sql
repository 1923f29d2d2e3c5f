-- Stand-in for SQL Server: procedure SP_ZacuvajKDrugoX @Sifra, @Ime, @BrojKD: a new client mark in
-- list KDrugo<@BrojKD>.
INSERT INTO [KDrugo{@BrojKD}] ([Sifra_{@BrojKD}K], [Ime_{@BrojKD}K]) VALUES (@Sifra, @Ime);
