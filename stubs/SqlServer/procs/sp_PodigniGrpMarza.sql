-- Stand-in for SQL Server: procedure sp_PodigniGrpMarza (BazaGrpMarza): a margin group's code and name.
SELECT Grupa_Marza, Ime_GrM FROM GrpMarza WHERE Grupa_Marza = @Grupa_Marza LIMIT 1;
