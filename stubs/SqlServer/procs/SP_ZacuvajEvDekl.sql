-- Stand-in for SQL Server: procedure SP_ZacuvajEvDekl (a-vlizl, MaskEvDekl, BazaEvDekl.ParamNov): stores
-- a new simplified export declaration in EvDekl under @Godina and @Rbr with the typed date, time,
-- packages, document text, vehicle, R/A/W numbers, client, border crossing and the foreign invoice
-- taken over (@Sifra_Oe, @Sifra_Dok, @Broj_Dok); its items follow through SP_ZacuvajEvDeklSta.
INSERT INTO EvDekl (Godina, Rbr, Datum_Dok, Cas, Br_Paketi, BrojDok, Reg_Vozilo, R_Broj, A_Broj, Sifra_Kup,
    Gran_Premin, W_Broj, R_Broj_Dop, Sifra_Oe, Sifra_Dok, Broj_Dok)
VALUES (@Godina, @Rbr, @Datum_Dok, @Cas, @Br_Paketi, @BrojDok, @Reg_Vozilo, @R_Broj, @A_Broj, @Sifra_kup,
    @Gran_Premin, @W_Broj, @R_Broj_Dop, @Sifra_Oe, @Sifra_Dok, @Broj_Dok);
