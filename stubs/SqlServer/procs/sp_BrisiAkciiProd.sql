-- Stand-in for SQL Server: procedure sp_BrisiAkciiProd @DokrID (BazaDokr.BrisiImaseAkcPak, a-matdok:
-- a document with packages changed or deleted): its packages (AkciiProd) go, to be written again.
DELETE FROM AkciiProd WHERE DokrId = @DokrID;
