-- Stand-in for SQL Server: procedure sp_ZacuvajVirmani, a new payment order as it is printed or
-- saved (IzvVirmani.PP, a-virman); the order takes the next VirID. @VirID is not sent here: the callers
-- send it only for an existing order, to sp_IzmeniVirmani or sp_BrisiVirmani.
INSERT INTO Virmani (Sifra_Virman, Sifra_Nal, Sifra_Ban_Nal, Sifra_Prim, Sifra_Ban_Prim, Pov_Nal, Pov_Prim, Banka_Nal, Banka_Prim,
    Ska_Nal, Ska_Prim, Iznos, Cel, Sifra, Nacin, Dat_Pec, Dat_Dok, Dat_Upl, Dat_Val, Broj_Db_Lk, Budzet, Uplatna, Prihodna,
    Sifra_Oe, Sifra_Dok, Broj_Dok, Prioritet)
VALUES (@Sifra_Virman, @Sifra_Nal, @Sifra_Ban_Nal, @Sifra_Prim, @Sifra_Ban_Prim, @Pov_Nal, @Pov_Prim, @Banka_Nal, @Banka_Prim,
    @Ska_Nal, @Ska_Prim, @Iznos, @Cel, @Sifra, @Nacin, @Dat_Pec, @Dat_Dok, @Dat_Upl, @Dat_Val, @Broj_Db_Lk, @Budzet, @Uplatna, @Prihodna,
    @Sifra_Oe, @Sifra_Dok, @Broj_Dok, @Prioritet);
