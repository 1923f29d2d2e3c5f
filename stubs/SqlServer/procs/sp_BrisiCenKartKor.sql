-- Stand-in for SQL Server: procedure sp_BrisiCenKartKor @Sifra_CeniKartKor (BazaCenKartKor, a-cenkartkor):
-- the level's prices, before they are written again; returns 0.
DELETE FROM CenKartKor WHERE Sifra_CeniKartKor = @Sifra_CeniKartKor;
