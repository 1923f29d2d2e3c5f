-- Stand-in for SQL Server: procedure SP_IzmeniEvDekl (a-vlizl, MaskEvDekl, BazaEvDekl.ParamIzm): changes
-- the declaration @Godina / @Rbr in EvDekl to the typed date, time, packages, document text,
-- vehicle, R/A/W numbers, client, border crossing and foreign invoice.
UPDATE EvDekl SET Datum_Dok = @Datum_Dok, Cas = @Cas, Br_Paketi = @Br_Paketi, BrojDok = @BrojDok,
    Reg_Vozilo = @Reg_Vozilo, R_Broj = @R_Broj, A_Broj = @A_Broj, Sifra_Kup = @Sifra_kup,
    Gran_Premin = @Gran_Premin, W_Broj = @W_Broj, R_Broj_Dop = @R_Broj_Dop, Sifra_Oe = @Sifra_Oe,
    Sifra_Dok = @Sifra_Dok, Broj_Dok = @Broj_Dok
WHERE Godina = @Godina AND Rbr = @Rbr;
