-- Stand-in for SQL Server: procedure SP_IzmeniKartKor (BazaKartKor, a-vnes_kor): a stored card
-- holder's changed fields, the personal details with them.
UPDATE KartKor SET ImeKor = @ImeKor, SMesto = @SMesto, LK = @LK, Aktiven = @Aktiven, Nov_Limit = @Nov_Limit,
    Sifra_Kup = @Sifra_Kup, Sifra_TipKartKor = @Sifra_TipKartKor, Adresa = @Adresa, Posta = @Posta, Telefon = @Telefon,
    Ime = @Ime, Sredno_Ime = @Sredno_Ime, Prezime = @Prezime, Datum_Rag = @datum_Rag, EMail = @EMail, Pol = @Pol,
    Profesija = @Profesija, BracenStatus = @BracenStatus, Tel2 = @Tel2, TelMobil = @TelMobil, ZabelKart = @ZabelKart
WHERE Sifra_OE = @Sifra_oe AND Sifra_Kor = @Sifra_Kor;
