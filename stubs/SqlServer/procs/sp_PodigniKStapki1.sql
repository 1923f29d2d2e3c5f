-- Stand-in for SQL Server: procedure sp_PodigniKStapki1: an interest list's own rates by date
-- (a-kstapki1).
SELECT BrQualerexLista, Datum_Od, God_Real_St FROM KStapki1 WHERE BrQualerexLista = @BrQualerexLista ORDER BY Datum_Od;
