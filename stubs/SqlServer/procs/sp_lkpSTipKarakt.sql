-- Stand-in for SQL Server: procedure sp_lkpSTipKarakt: the characteristics of a seventh mark of articles (a-podel_art7, BazaDrugoX.PodigniDodatno reads Sifra_Karakt).
SELECT Sifra_Karakt FROM TipKarakt WHERE Sifra_7 = @Sifra_7 ORDER BY Sifra_Karakt;
