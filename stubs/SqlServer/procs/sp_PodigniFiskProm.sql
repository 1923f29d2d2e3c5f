-- Stand-in for SQL Server: procedure sp_PodigniFiskProm @Sifra_OE, @Datum_Dok, @BrKasa: a register's
-- fiscal turnover of a day (BazaFiskProm).
SELECT * FROM FiskProm WHERE Sifra_OE = @Sifra_OE AND date(Datum_Dok) = date(@Datum_Dok) AND BrKasa = @BrKasa;
