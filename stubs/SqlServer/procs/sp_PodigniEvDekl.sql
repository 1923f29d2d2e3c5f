-- Stand-in for SQL Server: procedure sp_PodigniEvDekl (a-vlizl, MaskEvDekl, BazaEvDekl.ParamPodigni): the
-- declaration @Godina / @Rbr from EvDekl, with the columns BazaEvDekl.Smesti reads.
SELECT Godina, Rbr, Datum_Dok, Cas, Br_Paketi, BrojDok, Reg_Vozilo, R_Broj, A_Broj, Sifra_Kup, Gran_Premin,
       W_Broj, R_Broj_Dop, Sifra_Oe, Sifra_Dok, Broj_Dok
FROM EvDekl WHERE Godina = @Godina AND Rbr = @Rbr;
