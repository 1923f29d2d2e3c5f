-- Stand-in for SQL Server: procedure SP_DevNaimOdDevKalk @Sifra_oe, @Sifra_Dok, @Broj_Kalk
-- (BazaDevKalk, a-devkalk: a calculation opened): its customs tariff numbers in the order stored,
-- each with its name (CBroevi) and its two taxes.
SELECT n.CarBroj AS carbroj, IFNULL(c.Ime, '') AS ime, IFNULL(n.Danok1, 0) AS danok1, IFNULL(n.Danok2, 0) AS danok2
FROM DevNaim n LEFT JOIN CBroevi c ON c.CarBroj = n.CarBroj
WHERE n.Sifra_oe = @Sifra_oe AND n.Sifra_Dok = @Sifra_Dok AND n.Broj_Kalk = @Broj_Kalk
ORDER BY n.rowid;
