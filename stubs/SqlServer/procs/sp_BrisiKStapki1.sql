-- Stand-in for SQL Server: procedure sp_BrisiKStapki1: removes an interest list's own rates
-- (a-kstapki1, before they are written again).
DELETE FROM KStapki1 WHERE BrQualerexLista = @BrQualerexLista;
