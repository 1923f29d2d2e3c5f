-- Stand-in for SQL Server: procedure sp_PodigniEvDeklStav (a-vlizl, MaskEvDekl, BazaEvDekl.PodigniDodatno):
-- the items of the declaration @Godina / @Rbr from EvDeklSta in the order stored: tariff number,
-- its name from the customs tariff numbers (CBroevi, as a-vlizl's item field shows it), weights and values.
SELECT s.CarBroj, c.Ime,
       s.NetoTez, s.BrutoTez, s.FaktVred, s.StatVred
FROM EvDeklSta s LEFT JOIN CBroevi c ON c.CarBroj = s.CarBroj WHERE s.Godina = @Godina AND s.Rbr = @Rbr
ORDER BY s.rowid;
