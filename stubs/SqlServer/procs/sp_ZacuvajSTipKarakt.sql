-- Stand-in for SQL Server: procedure sp_ZacuvajSTipKarakt: one characteristic of a seventh mark of articles (a-podel_art7, BazaDrugoX.DodatnoNov).
INSERT INTO TipKarakt (Sifra_7, Sifra_Karakt) VALUES (@Sifra_7, @Sifra_Karakt);
