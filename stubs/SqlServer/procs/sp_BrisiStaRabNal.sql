-- Stand-in for SQL Server: procedure sp_BrisiStaRabNal, deletes a work order's items before they are
-- written again (BazaRabN.DodBrs).
DELETE FROM StaRabNal WHERE RabNalID = @RabNalID;
