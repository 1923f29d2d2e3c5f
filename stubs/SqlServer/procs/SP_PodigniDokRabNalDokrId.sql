-- Stand-in for SQL Server: procedure SP_PodigniDokRabNalDokrId, the work order of a requisition or
-- receipt (BazaDokRabNal.PodigniVoPodKlasaDodatno reads only the output parameters; a document
-- without a link answers NULLs).
SELECT r.Broj_RabN AS Broj_RabN, d.Sifra_Smena AS Sifra_Smena, d.Grupa_DokRab AS Grupa_DokRab, d.Kolic_Topli AS Kolic_Topli,
    d.RabNalID AS RabNalID, d.PoluprDali AS PoluprDali, d.Tip_RabStav AS Tip_RabStav, d.Sifra_PFaza AS Sifra_PFaza
FROM (SELECT 1) LEFT JOIN DokRabNal d ON d.DokrID = @DokrID LEFT JOIN RabNal r ON r.RabNalID = d.RabNalID;
