-- Stand-in for SQL Server: procedure sp_BrisiDevNarStavk @DevNarId (BazaDevNar, a-devnar): the
-- items of a foreign-currency order removed from DevNarStavk before they are stored anew.
DELETE FROM DevNarStavk WHERE DevNarId = @DevNarId;
