-- Stand-in for SQL Server: procedure sp_BrisiMagStavr, deletes the warehouse items of the material
-- document @DokrID (before a change writes them again, or with the document).
DELETE FROM MagStavr WHERE DokrID = @DokrID;
