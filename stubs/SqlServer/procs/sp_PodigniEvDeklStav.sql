-- Stand-in for SQL Server: procedure sp_PodigniEvDeklStav (a-vlizl, MaskEvDekl, BazaEvDekl.PodigniDodatno):
-- the items of the declaration @Godina / @Rbr from EvDeklSta in the order stored: tariff number,
-- the name of the articles (KatArt) under that tariff number, weights and values.
SELECT s.CarBroj, (SELECT MIN(a.ImeArt) FROM KatArt a WHERE a.CarBroj = s.CarBroj) AS Ime,
       s.NetoTez, s.BrutoTez, s.FaktVred, s.StatVred
FROM EvDeklSta s WHERE s.Godina = @Godina AND s.Rbr = @Rbr
ORDER BY s.rowid;
