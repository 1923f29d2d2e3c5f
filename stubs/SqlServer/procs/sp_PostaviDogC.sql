-- Stand-in for SQL Server: procedure sp_PostaviDogC (a-promcen, ObrPromCena.PostaviDogCena, for the unit
-- Konfig vrzi_dogc_org names): the article's agreed price (KatArt.DogCena) of @sifra_art becomes @dogcena;
-- return status 0.
UPDATE KatArt SET DogCena = @dogcena WHERE Sifra_Art = @sifra_art;
SELECT 0 AS RETURN_VALUE;
