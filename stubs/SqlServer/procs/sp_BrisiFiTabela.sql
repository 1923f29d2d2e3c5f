-- Stand-in for SQL Server: procedure sp_BrisiFiTabela (a-fitab): a financial table removed.
DELETE FROM FiTabela WHERE FiID = @FiID;
