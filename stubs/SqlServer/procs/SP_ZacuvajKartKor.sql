-- Stand-in for SQL Server: procedure SP_ZacuvajKartKor @Sifra_oe, @Sifra_Kor, @ImeKor, ... (the
-- card holder's fields). Stores a new card holder with the personal details a club card keeps.
INSERT INTO KartKor (Sifra_OE, Sifra_Kor, ImeKor, SMesto, LK, Aktiven, Nov_Limit, Sifra_Kup, Sifra_TipKartKor,
    Adresa, Posta, Telefon, Ime, Sredno_Ime, Prezime, Datum_Rag, EMail, Pol, Profesija, BracenStatus, Tel2, TelMobil, ZabelKart)
VALUES (@Sifra_oe, @Sifra_Kor, @ImeKor, @SMesto, @LK, @Aktiven, @Nov_Limit, @Sifra_Kup, @Sifra_TipKartKor,
    @Adresa, @Posta, @Telefon, @Ime, @Sredno_Ime, @Prezime, @datum_Rag, @EMail, @Pol, @Profesija, @BracenStatus, @Tel2, @TelMobil, @ZabelKart);
