-- Stand-in for SQL Server: procedure sp_PodigniKartKor @Sifra_oe, @Sifra_Kor (BazaKartKor.Podigni,
-- a-vnes_kor): the card holder of the unit with the names of the linked codes (Matic_KartKor).
SELECT * FROM Matic_KartKor WHERE Sifra_OE = @Sifra_oe AND Sifra_Kor = @Sifra_Kor;
