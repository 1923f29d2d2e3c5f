-- Stand-in for SQL Server: procedure sp_BrisiEvDeklSta (a-vlizl, MaskEvDekl, BazaEvDekl.DodBrs): removes
-- every item of the declaration @Godina / @Rbr from EvDeklSta (before a change stores them anew, or
-- before the declaration is deleted).
DELETE FROM EvDeklSta WHERE Godina = @Godina AND Rbr = @Rbr;
