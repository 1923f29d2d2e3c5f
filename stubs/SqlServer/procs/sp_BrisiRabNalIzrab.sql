-- Stand-in for SQL Server: procedure sp_BrisiRabNalIzrab @RabNalID (BazaRabN.DodBrs with Konfig
-- zemjod: a changed work order before its hours are written again, and a deleted one): removes the
-- work order's labour hours.
DELETE FROM RabNalIzrab WHERE RabNalID = @RabNalID;
