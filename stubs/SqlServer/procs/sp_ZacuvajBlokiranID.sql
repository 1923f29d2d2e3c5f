-- Stand-in for SQL Server: procedure sp_ZacuvajBlokiranID, a document blocked or freed by its id
-- (a-raskn-norm blocks a bill once its materials are issued).
UPDATE Dokr SET Blokiran = @Blokiran WHERE DokrID = @DokrID;
