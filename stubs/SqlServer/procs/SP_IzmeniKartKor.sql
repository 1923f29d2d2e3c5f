-- Stand-in for SQL Server: procedure SP_IzmeniKartKor (BazaKartKor, a-vnes_kor): a stored card
-- holder's changed fields, the personal details with them. The holder is the one of the unit it
-- was loaded from (@Sifra_Oe_Podigni, Matic_KartKor's Sifra_OE), else of @Sifra_oe.
UPDATE KartKor SET ImeKor = @ImeKor, SMesto = @SMesto, LK = @LK, Aktiven = @Aktiven, Nov_Limit = @Nov_Limit,
    Sifra_Kup = @Sifra_Kup, Sifra_TipKartKor = @Sifra_TipKartKor, Adresa = @Adresa, Posta = @Posta, Telefon = @Telefon,
    Ime = @Ime, Sredno_Ime = @Sredno_Ime, Prezime = @Prezime, Datum_Rag = @datum_Rag, EMail = @EMail, Pol = @Pol,
    Profesija = @Profesija, BracenStatus = @BracenStatus, Tel2 = @Tel2, TelMobil = @TelMobil, ZabelKart = @ZabelKart
WHERE Sifra_OE = COALESCE(@Sifra_Oe_Podigni, @Sifra_oe) AND Sifra_Kor = @Sifra_Kor;
