-- Stand-in for SQL Server: procedure sp_PodigniFiTabela @FiID: the header of a user-defined financial
-- table (a-fitab under a-fittab, BazaFiTab): its names and the account its costs are spread from.
SELECT * FROM FiTabela WHERE FiID = CAST(@FiID AS INTEGER);
