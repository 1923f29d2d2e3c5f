-- Stand-in for SQL Server: procedure SP_ZacuvajKartProm: a new account entry (F, Dolzi) or payment
-- (U, Pobaruva) of a card holder (a-kartprom, a-kartupl).
INSERT INTO KartProm (Sifra_Mark, Sifra_Oe, Sifra_Kor, Sifra_Nac, Datum_Ska, Broj_Ska, Dolzi, Pobaruva, FraUpl, Sifra_Kup) VALUES (@Sifra_Mark, @Sifra_Oe, @Sifra_Kor, @Sifra_Nac, date(@Datum_Ska), @Broj_Ska, @Dolzi, @Pobaruva, @FraUpl, @Sifra_Kup);
