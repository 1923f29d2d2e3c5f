-- Stand-in for SQL Server: procedure sp_BrisiStaAmbal @DokrId: the packaging lines of a document
-- (kept as its items under the packaging's code, sp_ZacuvajStaAmbal) go before a change writes them
-- again and with the document (BazaDokr.DodBrs under Konfig amb_vo_art D).
DELETE FROM Stavr WHERE DokrID = @DokrId AND Sifra_Art IN (SELECT Sifra_Amb FROM KatAmb);
