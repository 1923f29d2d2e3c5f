-- Stand-in for SQL Server: procedure SP_BrisiDevFra @DevFraID (BazaDevFra.ParamBrisi, a-devfri): a
-- foreign-currency invoice's header removed from DevFra.
DELETE FROM DevFra WHERE DevFraID = @DevFraID;
