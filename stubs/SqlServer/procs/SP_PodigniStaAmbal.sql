-- Stand-in for SQL Server: procedure SP_PodigniStaAmbal @dokrid (BazaDokr.PodigniAmb, a-matdok with
-- Konfig amb_vo_art D: a document reopened): its packaging lines, which the stand-in keeps as the
-- document's items under a packaging code (sp_ZacuvajStaAmbal), with the packaging's name.
SELECT s.Sifra_Art AS Sifra_Amb, s.Kolic AS kolic, NULL AS So_GAmb, a.ImeAmb
FROM Stavr s JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
WHERE s.DokrID = @dokrid ORDER BY s.RBr;
