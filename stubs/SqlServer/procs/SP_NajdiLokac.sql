-- Stand-in for SQL Server: procedure SP_NajdiLokac @sifra_art, @Lokacija OUTPUT (UnvMater.NajdiLokacZaArt;
-- the orders printed by location, a-matdok's item check of the pick list): the article's location
-- in the warehouse (KatArt.lokacija), empty when it has none or is unknown.
SELECT COALESCE((SELECT lokacija FROM KatArt WHERE Sifra_Art = @sifra_art), '') AS Lokacija;
