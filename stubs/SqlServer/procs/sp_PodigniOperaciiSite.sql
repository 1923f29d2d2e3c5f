-- Stand-in for SQL Server: procedure sp_PodigniOperaciiSite, every operation with its default
-- right (Dozv_Def 'D' allowed to everyone unless a role's privilege says otherwise).
SELECT Operacija, Dozv_Def FROM Operacii ORDER BY Operacija;
