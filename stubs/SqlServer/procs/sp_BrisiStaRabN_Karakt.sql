-- Stand-in for SQL Server: procedure sp_BrisiStaRabN_Karakt @RabNalId (BazaZapPrerab.BrsStaRabNKarakt,
-- a-zprerab: a changed record before its items' characteristics are written again, and a deleted
-- one): removes the characteristics of that work order.
DELETE FROM StaRabNKarakt WHERE RabNalId = @RabNalId;
