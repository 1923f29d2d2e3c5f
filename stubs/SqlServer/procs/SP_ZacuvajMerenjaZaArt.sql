-- Stand-in for SQL Server: procedure SP_ZacuvajMerenjaZaArt, a new measurement of a supplier's article on a day (a-merenjazaart, BazaMerenjaZaArt; table MerenjaZaArt).
INSERT INTO MerenjaZaArt (Sifra_Kup, Datum, Sifra_Art, Vrednost, Proteini) VALUES (@Sifra_Kup, date(@Datum), @Sifra_Art, @Vrednost, @Proteini);
