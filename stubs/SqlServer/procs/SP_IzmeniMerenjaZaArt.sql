-- Stand-in for SQL Server: procedure SP_IzmeniMerenjaZaArt, a stored measurement (a-merenjazaart, BazaMerenjaZaArt) changed (MerenjaZaArt).
UPDATE MerenjaZaArt SET Vrednost = @Vrednost, Proteini = @Proteini WHERE Sifra_Kup = @Sifra_Kup AND Datum = date(@Datum) AND Sifra_Art = @Sifra_Art;
