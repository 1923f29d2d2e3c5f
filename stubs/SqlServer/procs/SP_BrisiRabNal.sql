-- Stand-in for SQL Server: procedure SP_BrisiRabNal, deletes a work order (its items go first
-- through sp_BrisiStaRabNal).
DELETE FROM RabNal WHERE RabNalID = @RabNalID;
