-- Stand-in for SQL Server: procedure sp_BrisiStaOdobr, drops a financial approval's items before
-- they are written again or the approval is deleted (BazaFinDok, "OD").
DELETE FROM StaOdobr WHERE AnID_Odob = @AnId_Odob;
