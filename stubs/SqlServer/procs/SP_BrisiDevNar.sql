-- Stand-in for SQL Server: procedure SP_BrisiDevNar @DevNarId (BazaDevNar.ParamBrisi, a-devnar): a
-- foreign-currency order's header removed from DevNar.
DELETE FROM DevNar WHERE DevNarId = @DevNarId;
