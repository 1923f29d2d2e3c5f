-- Stand-in for SQL Server: procedure sp_BrisiFiZbir @FiId: a financial table's sums removed before they are
-- written again (a-fitab).
DELETE FROM FiZbir WHERE FiID = @FiId;
