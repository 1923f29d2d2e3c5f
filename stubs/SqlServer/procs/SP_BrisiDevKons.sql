-- Stand-in for SQL Server: procedure SP_BrisiDevKons (BazaKonsDok.ParamBrisi, a-konsdok): a
-- consignment document's header removed from DevKons by its @DevKonsID, after its items.
DELETE FROM DevKons WHERE DevkonsID = @DevKonsID;
