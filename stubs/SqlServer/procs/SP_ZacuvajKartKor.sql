-- Stand-in for SQL Server: procedure SP_ZacuvajKartKor @Sifra_oe, @Sifra_Kor, @ImeKor, ... (the
-- card holder's fields). Stores a new card holder.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor)
VALUES (@Sifra_oe, @Sifra_Kor, @ImeKor, @SMesto, @LK, @Aktiven, @Nov_Limit, @Sifra_Kup, @Sifra_TipKartKor);
