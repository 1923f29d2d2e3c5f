-- Stand-in for SQL Server: procedure SP_PodigniKartProm: a card holder's account entry or payment by
-- its key (a-kartprom, a-kartupl, a-kartupl_kom; BazaKartProm).
SELECT * FROM KartProm WHERE Sifra_Mark = @Sifra_Mark AND Sifra_Oe = @Sifra_Oe AND Sifra_Kor = @Sifra_Kor AND Sifra_Nac = @Sifra_Nac
    AND date(Datum_Ska) = date(@Datum_Ska) AND Broj_Ska = @Broj_Ska;
