-- Stand-in for SQL Server: procedure sp_BrisiDevCar @AnId (BazaFinDok.DodatnoBrisi: a financial
-- document deleted, or a-devkalk's customs document changed, before its lines are written again):
-- the document's customs cost lines go from DevCar.
DELETE FROM DevCar WHERE AnId = @AnId;
