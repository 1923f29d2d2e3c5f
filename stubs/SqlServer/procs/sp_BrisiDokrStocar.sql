-- Stand-in for SQL Server: procedure sp_BrisiDokrStocar, the animal lines of a livestock document
-- (BazaDokrStocar, before a changed document's lines are written again).
DELETE FROM DokrStocar WHERE DokrID = @DokrID;
