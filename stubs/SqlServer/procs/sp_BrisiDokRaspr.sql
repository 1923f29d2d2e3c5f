-- Stand-in for SQL Server: procedure sp_BrisiDokRaspr @DokrId (BazaDokr.BrisiDokRaspr, before a
-- document with distribution rows is saved again or deleted): its distribution rows go.
DELETE FROM DokRaspr WHERE DokrID = @DokrId;
