-- Stand-in for SQL Server: procedure sp_PodigniDokRaspr @DokrID (BazaDokr.PodigniDokRaspr, obrKniz
-- NapraviGStav for the types in Konfig TipDRaspr, IzvMater's subreport): the document's
-- distribution rows in their order, with the names of their division and cost centre.
SELECT r.Sifra_Div, d.ImeDiv, r.Sifra_TrosM, t.ImeTrosM, r.Kolicina, r.BrMarkica
FROM DokRaspr r LEFT JOIN Divizii d ON d.Sifra_Div = r.Sifra_Div LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = r.Sifra_TrosM
WHERE r.DokrID = @DokrID
ORDER BY r.DokRasprID;
