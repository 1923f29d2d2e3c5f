-- Stand-in for SQL Server: procedure sp_BrisiDevFraStavk @DevFraID (BazaDevFra, a-devfri): the
-- items of a foreign-currency invoice removed from DevFraStavk before they are stored anew.
DELETE FROM DevFraStavk WHERE DevFraID = @DevFraID;
