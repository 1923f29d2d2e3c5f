-- Stand-in for SQL Server: procedure SP_ZacuvajCenDogSta, one article of a contract price list.
INSERT INTO CenDogSta (Sifra_Kup, TipKup, DogBr, Rbr, Sifra_Art, Cena, DanCena, Uces, Kolic_Dog, AktivenSta, Opis_Cena)
VALUES (@Sifra_Kup, @TipKup, @DogBr, @Rbr, @Sifra_art, @Cena, @DanCena, @Uces, @Kolic_Dog, @AktivenSta, @Opis_Cena);
