-- Stand-in for SQL Server: procedure SP_DevNaimStOdDevKalk @Sifra_oe, @Sifra_Dok, @Broj_Kalk, @CarBroj
-- (BazaDevKalk, a-devkalk: a calculation opened, once per customs tariff number): the descriptions
-- and amounts under that number, in the order stored.
SELECT Opis AS opis, IFNULL(Iznos, 0) AS iznos FROM DevNaimSt
WHERE Sifra_oe = @Sifra_oe AND Sifra_Dok = @Sifra_Dok AND Broj_Kalk = @Broj_Kalk AND CarBroj = @CarBroj
ORDER BY rowid;
