-- Stand-in for SQL Server: procedure sp_DajArtOdProizv, the articles a production plant makes
-- (PodgRandGR's article list): the finished articles with a stored recipe (SostavKontr), code and name.
SELECT DISTINCT k.Sifra_Art, k.ImeArt FROM SostavKontr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art ORDER BY k.Sifra_Art;
