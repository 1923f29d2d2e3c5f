-- Stand-in for SQL Server: procedure SP_BrisiEvDekl (a-vlizl, MaskEvDekl, BazaEvDekl.ParamBrisi): removes
-- the declaration @Godina / @Rbr from EvDekl (its items went before, through sp_BrisiEvDeklSta, whose
-- key parameters the command still carries).
DELETE FROM EvDekl WHERE Godina = @Godina AND Rbr = @Rbr;
