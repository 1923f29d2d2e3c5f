-- Stand-in for SQL Server: procedure sp_BrisiFiStavki @FiId: a financial table's rows removed before they
-- are written again (a-fitab).
DELETE FROM FiStavki WHERE FiID = @FiId;
