-- Stand-in for SQL Server: procedure SP_IzmeniKartProm: changes a card holder's entry: its amounts
-- and client (a-kartupl, a-kartupl_kom).
UPDATE KartProm SET Dolzi = @Dolzi, Pobaruva = @Pobaruva, FraUpl = @FraUpl, Sifra_Kup = @Sifra_Kup
WHERE Sifra_Mark = @Sifra_Mark AND Sifra_Oe = @Sifra_Oe AND Sifra_Kor = @Sifra_Kor AND Sifra_Nac = @Sifra_Nac
    AND date(Datum_Ska) = date(@Datum_Ska) AND Broj_Ska = @Broj_Ska;
