-- Stand-in for SQL Server: procedure SP_ZacuvajEvDeklSta (a-vlizl, MaskEvDekl, BazaEvDekl.CistoDodatnoNov):
-- stores one item of the declaration @Godina / @Rbr in EvDeklSta: the customs tariff number
-- @CarBroj with its net and gross weights, invoice and statistical values.
INSERT INTO EvDeklSta (Godina, Rbr, CarBroj, NetoTez, BrutoTez, FaktVred, StatVred)
VALUES (@Godina, @Rbr, @CarBroj, @NetoTez, @BrutoTez, @FaktVred, @StatVred);
