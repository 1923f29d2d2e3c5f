-- Stand-in for SQL Server: procedure sp_BrisiMerenjaZaArt, deletes a measurement (a-merenjazaart, BazaMerenjaZaArt; table MerenjaZaArt).
DELETE FROM MerenjaZaArt WHERE Sifra_Kup = @Sifra_Kup AND Datum = date(@Datum) AND Sifra_Art = @Sifra_Art;
