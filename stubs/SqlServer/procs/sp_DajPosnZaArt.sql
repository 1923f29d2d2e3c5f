-- Stand-in for SQL Server: procedure sp_DajPosnZaArt @sifra_art, @POsn OUTPUT
-- (UnvMater.NajdiPOsnZaArt: the VAT rate of an article, from its tariff in Tarifi).
SELECT t.ProcOsn AS POsn FROM KatArt a JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar WHERE a.Sifra_Art = @sifra_art;
