-- Stand-in for SQL Server: procedure sp_IzmeniVirmani, a reopened payment order written again
-- by its VirID when it is saved or printed once more (IzvVirmani.PP).
UPDATE Virmani SET Sifra_Virman = @Sifra_Virman, Sifra_Nal = @Sifra_Nal, Sifra_Ban_Nal = @Sifra_Ban_Nal, Sifra_Prim = @Sifra_Prim,
    Sifra_Ban_Prim = @Sifra_Ban_Prim, Pov_Nal = @Pov_Nal, Pov_Prim = @Pov_Prim, Banka_Nal = @Banka_Nal, Banka_Prim = @Banka_Prim,
    Ska_Nal = @Ska_Nal, Ska_Prim = @Ska_Prim, Iznos = @Iznos, Cel = @Cel, Sifra = @Sifra, Nacin = @Nacin, Dat_Pec = @Dat_Pec,
    Dat_Dok = @Dat_Dok, Dat_Upl = @Dat_Upl, Dat_Val = @Dat_Val, Broj_Db_Lk = @Broj_Db_Lk, Budzet = @Budzet, Uplatna = @Uplatna,
    Prihodna = @Prihodna, Sifra_Oe = @Sifra_Oe, Sifra_Dok = @Sifra_Dok, Broj_Dok = @Broj_Dok, Prioritet = @Prioritet
WHERE VirID = @VirID;
