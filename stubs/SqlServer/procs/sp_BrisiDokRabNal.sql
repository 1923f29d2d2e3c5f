-- Stand-in for SQL Server: procedure sp_BrisiDokRabNal, unties a deleted requisition or receipt
-- from its work order.
DELETE FROM DokRabNal WHERE DokrID = @DokrID;
