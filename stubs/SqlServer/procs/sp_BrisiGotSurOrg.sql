-- Stand-in for SQL Server: procedure sp_BrisiGotSurOrg, the units of materials of a selling unit
-- (a-gotovsurovorg: an edit deletes them before the rows are written again).
DELETE FROM GotovSurovOrg WHERE Sifra_OE_Got = @Sifra_OE_Got;
