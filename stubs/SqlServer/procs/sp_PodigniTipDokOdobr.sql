-- Stand-in for SQL Server: procedure sp_PodigniTipDokOdobr, the document types of approvals per
-- document for a-anal-odobr-art's check list (code, name): the types of the stored approvals
-- (StaDokrOdobr).
SELECT t.Sifra_dok AS Sifra, t.ImeDok AS Ime FROM TipDok t
WHERE t.Sifra_dok IN (SELECT Sifra_Dok FROM StaDokrOdobr) ORDER BY t.Sifra_dok;
