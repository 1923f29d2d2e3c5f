-- Stand-in for SQL Server: procedure sp_PodigniKDrugoX @Sifra, @BrojKD: the stored client mark of
-- list KDrugo<@BrojKD> (BazaKDrugoX reads Sifra_<n>K, Ime_<n>K).
SELECT * FROM [Matic_KDrugo{@BrojKD}] WHERE Kluc = @Sifra;
