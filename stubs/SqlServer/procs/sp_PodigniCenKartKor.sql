-- Stand-in for SQL Server: procedure sp_PodigniCenKartKor @Sifra_CeniKartKor (BazaCenKartKor, a-cenkartkor):
-- the level's stored article prices with the articles' names; no rows, a level without prices.
SELECT c.Sifra_CeniKartKor, c.Sifra_art, COALESCE(a.ImeArt, '') AS ImeArt, c.Cena, c.Popust
FROM CenKartKor c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_art WHERE c.Sifra_CeniKartKor = @Sifra_CeniKartKor ORDER BY c.Sifra_art;
