-- Stand-in for SQL Server: procedure sp_BrisiKartKor @Sifra_oe, @Sifra_Kor (BazaKartKor, a-vnes_kor):
-- deletes the card holder.
DELETE FROM KartKor WHERE Sifra_OE = @Sifra_oe AND Sifra_Kor = @Sifra_Kor;
