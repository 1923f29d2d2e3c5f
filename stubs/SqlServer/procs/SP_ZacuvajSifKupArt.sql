-- Stand-in for SQL Server: procedure SP_ZacuvajSifKupArt (BazaAltSifArt, a-komart_altsif): one article's code for the client.
INSERT INTO SifKupArt (Sifra_Kup, Sifra_art, Sifra_Art_Kup, Prik_Fakt) VALUES (@Sifra_Kup, @Sifra_art, @Sifra_art_Kup, @Prik_Fakt);
