-- Stand-in for SQL Server: procedure sp_BrisiZatv @AnId (BazaFinDok.DodatnoBrisi, before the
-- settlements are written again): the settlements the document made.
DELETE FROM Zatv WHERE AnId1 = @AnId;
