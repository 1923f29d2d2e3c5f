-- Stand-in for SQL Server: procedure SP_PostaviNabcenaUsl @dokrid (RETURN 0)
-- (UnvMater.UslugiNabceniStaviNa0, after a sale, an invoice or a currency invoice is saved): the
-- items of the document that are services (KatArt.SMatUsl 'U') carry no purchase price: 0.
UPDATE Stavr SET NabCena = 0
WHERE DokrID = @dokrid AND Sifra_Art IN (SELECT Sifra_Art FROM KatArt WHERE SMatUsl = 'U');
