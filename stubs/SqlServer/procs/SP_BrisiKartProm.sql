-- Stand-in for SQL Server: procedure SP_BrisiKartProm: deletes a card holder's entry (a-kartprom,
-- a-kartupl).
DELETE FROM KartProm WHERE Sifra_Mark = @Sifra_Mark AND Sifra_Oe = @Sifra_Oe AND Sifra_Kor = @Sifra_Kor AND Sifra_Nac = @Sifra_Nac
    AND date(Datum_Ska) = date(@Datum_Ska) AND Broj_Ska = @Broj_Ska;
