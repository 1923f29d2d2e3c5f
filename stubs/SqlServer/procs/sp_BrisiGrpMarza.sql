-- Stand-in for SQL Server: procedure sp_BrisiGrpMarza (BazaGrpMarza, on delete and before a change
-- is saved again): all rows of the margin group.
DELETE FROM GrpMarza WHERE Grupa_Marza = @Grupa_Marza;
