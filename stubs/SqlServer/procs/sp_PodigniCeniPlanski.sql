-- Stand-in for SQL Server: procedure sp_PodigniCeniPlanski, the planned prices of an org-unit group
-- from a date (a-ceniplanski, BazaCeniPlanski), with the article's name; no row is no price list.
SELECT c.Sif_GrOrg, c.Vazi_Od, c.Sifra_Art, a.ImeArt, c.Cena, c.DanCena
FROM CeniPlanski c LEFT JOIN KatArt a ON a.Sifra_Art = c.Sifra_Art
WHERE c.Sif_GrOrg = @Sif_GrOrg AND date(c.Vazi_Od) = date(@Vazi_Od)
ORDER BY c.rowid;
