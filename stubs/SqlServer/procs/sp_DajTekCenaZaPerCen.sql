-- Stand-in for SQL Server: procedure sp_DajTekCenaZaPerCen @sifra_tipc, @sifra_art and the outputs
-- @Cena, @NabCena, @POsn (MaskPerCenCeni, an article typed into a periodic price list): the
-- article's current retail price and purchase price in the catalogue and its tariff rate.
-- @sifra_tipc (the periodic list's type) chooses nothing: the catalogue keeps one current price.
SELECT a.MalCena AS Cena, a.Nabavna AS NabCena, COALESCE(t.ProcOsn, 0) AS POsn
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar WHERE a.Sifra_Art = rtrim(@sifra_art);
