-- Stand-in for SQL Server: procedure sp_BrisiWhmLokacGrupi @Sifra_Oe, @Sifra_Gr: the locations of
-- an article group, removed before its rows are written again (a-whmlokacgrupi); with no group
-- given, those of every group of the unit.
DELETE FROM WhmLokacGrupi WHERE Sifra_Oe = @Sifra_Oe AND (@Sifra_Gr IS NULL OR Sifra_Gr = @Sifra_Gr);
