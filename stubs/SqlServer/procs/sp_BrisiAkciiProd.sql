-- Stand-in for SQL Server: procedure sp_BrisiAkciiProd (a-matdok with Konfig akciiprodtab, a
-- document with packages changed or deleted: BazaDokr.BrisiImaseAkcPak): its packages removed.
DELETE FROM AkciiProd WHERE DokrID = @DokrID;
