-- Stand-in for SQL Server: procedure sp_BrisiFiKonta @FiId: a financial table's accounts removed before they
-- are written again (a-fitab).
DELETE FROM FiKonta WHERE FiID = @FiId;
