-- Stand-in for SQL Server: procedure sp_WMS_StaviNarReal @DokrID, @NarID (UnvNarForm.ZatvNaracka;
-- a-podelnar's sub-order of an order whose document's warehouse items were scanned): the order counts
-- as realized by that document (Naracki.Realiziran, Realiz_Na, DokrID).
UPDATE Naracki SET Realiziran = 'D', Realiz_Na = datetime('now'), DokrID = @DokrID WHERE NarID = @NarID;
