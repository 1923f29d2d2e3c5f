-- Stand-in for SQL Server: procedure RK_ZacuvajKPlkProm @Sifra_oe, @Grp_Kasa, @BrKasa, @Broj_Ska,
-- @Sifra_Nac, @Iznos, @Sifra_Kup, @Broj_Nac, @Opis, @Kamata (BazaPromet, one payment line of a
-- receipt: a method and its amount, the change as a negative amount). Lines are numbered in order.
INSERT INTO KPlkProm (Sifra_oe, Grp_Kasa, BrKasa, Broj_Ska, Rbr, Sifra_Nac, Iznos, Sifra_Kup, Broj_Nac, Opis, Kamata)
SELECT @Sifra_oe, @Grp_Kasa, @BrKasa, @Broj_Ska, COUNT(*) + 1, @Sifra_Nac, @Iznos, @Sifra_Kup, @Broj_Nac, @Opis, @Kamata
FROM KPlkProm WHERE Sifra_oe = @Sifra_oe AND Grp_Kasa = @Grp_Kasa AND BrKasa = @BrKasa AND Broj_Ska = @Broj_Ska;
