-- Stand-in for SQL Server: procedure sp_PodigniFiKonta @FiId: the accounts of a financial table's rows
-- (a-fitab), with the cost centre's name.
SELECT k.*, t.ImeTrosM FROM FiKonta k LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = k.Sifra_TrosM WHERE k.FiID = @FiId ORDER BY k.RbrFi, k.rowid;
