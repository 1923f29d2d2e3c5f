-- Stand-in for SQL Server: procedure SP_IzmeniKartKor (BazaKartKor, a-vnes_kor): a stored card
-- holder's changed fields (those KartKor keeps).
UPDATE KartKor SET ImeKor = @ImeKor, SMesto = @SMesto, LK = @LK, Aktiven = @Aktiven, Nov_Limit = @Nov_Limit,
    Sifra_Kup = @Sifra_Kup, Sifra_TipKartKor = @Sifra_TipKartKor
WHERE Sifra_OE = @Sifra_oe AND Sifra_Kor = @Sifra_Kor;
