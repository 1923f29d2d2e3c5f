-- Stand-in for SQL Server: procedure sp_PodigniMerenjaZaArt, one measurement (a-merenjazaart, BazaMerenjaZaArt) by supplier, day and article (MerenjaZaArt).
SELECT * FROM MerenjaZaArt WHERE Sifra_Kup = @Sifra_Kup AND Datum = date(@Datum) AND Sifra_Art = @Sifra_Art;
