-- Stand-in for SQL Server: procedure SP_NajdiEdMKatBr @sifra_art, @edmera OUTPUT, @alt_ime2 OUTPUT,
-- @procosn OUTPUT (UnvMater.DajEdmKatBr): an article's unit of measure, catalogue number (its
-- Alt_Ime2) and VAT rate (its tariff in Tarifi).
SELECT a.EdMera AS edmera, a.Alt_Ime2 AS alt_ime2, t.ProcOsn AS procosn
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar WHERE a.Sifra_Art = @sifra_art;
