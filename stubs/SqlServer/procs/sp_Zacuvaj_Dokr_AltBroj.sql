-- Stand-in for SQL Server: procedure sp_Zacuvaj_Dokr_AltBroj @DokrId, @AltBroj
-- (BazaRabN.ZacuvajDokrAltBroj: a work order's documents, and a-matdok's issue document, with
-- Konfig's AutoAuto): the alternative number of the document of that ID.
UPDATE Dokr SET AltBroj = @AltBroj WHERE DokrID = @DokrId;
