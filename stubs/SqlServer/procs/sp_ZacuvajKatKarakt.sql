-- Stand-in for SQL Server: procedure sp_ZacuvajKatKarakt @Sifra_Art, @Sifra_Karakt, @Karakt: one
-- characteristic of the article.
INSERT INTO KatKarakt (Sifra_Art, Sifra_Karakt, Karakt) VALUES (@Sifra_Art, @Sifra_Karakt, @Karakt);
