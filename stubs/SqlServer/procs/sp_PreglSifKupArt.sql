-- Stand-in for SQL Server: procedure sp_PreglSifKupArt @Sifra_Kup (BazaAltSifArt, a-komart_altsif): the
-- client's stored codes of the articles with the articles' names; no rows, a client without them.
SELECT s.Sifra_Kup, s.Sifra_art, COALESCE(a.ImeArt, '') AS ImeArt, s.Sifra_Art_Kup, s.Prik_Fakt
FROM SifKupArt s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_art WHERE s.Sifra_Kup = @Sifra_Kup ORDER BY s.Sifra_art;
