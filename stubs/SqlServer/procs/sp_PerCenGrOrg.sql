-- Stand-in for SQL Server: procedure sp_PerCenGrOrg (ObrPerCenGrOrg, a-percen-grorg): the prices of
-- the periodic price list type @Sifra_TipC that hold on @Datum (PerCenCeni) become the articles'
-- prices in the group of organizational units @Sif_GrOrg (CenGrOrg).
INSERT OR REPLACE INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten)
SELECT p.Sifra_Art, rtrim(@Sif_GrOrg), p.Cena, COALESCE(c.Dozv, 'D'), COALESCE(c.CenaR, 0), COALESCE(c.Ispraten, '')
FROM PerCenCeni p LEFT JOIN CenGrOrg c ON c.Sifra_Art = p.Sifra_Art AND c.Sif_GrOrg = rtrim(@Sif_GrOrg)
WHERE p.Sifra_TipC = rtrim(@Sifra_TipC) AND date(p.Datum_Od) <= date(@Datum) AND date(COALESCE(p.Datum_Do, @Datum)) >= date(@Datum);
