-- Stand-in for SQL Server: procedure SP_DajPlanCenaZaArt @Sifra_Oe, @Sifra_Art, @Datum_Cena, @Cena
-- OUTPUT, @DanCena OUTPUT, @ImaZapis OUTPUT (UnvMater.NajdiPlanskaCena; a-matdok's items with the
-- unit's OrgEd.Vleci_PlanskaC, a-magstavr, a-devfra, a-dgen, the work orders and the processing
-- records): the planned price (CeniPlanski, a-ceniplanski) of article @Sifra_Art in force on
-- @Datum_Cena for a group of units (SGrOrg) unit @Sifra_Oe belongs to, the latest from; @DanCena 'D'
-- when that price includes VAT, @ImaZapis 'D' when there is such a price ('N' and 'N' otherwise).
SELECT COALESCE(c.Cena, 0) AS Cena,
       CASE WHEN c.DanCena = 'D' THEN 'D' ELSE 'N' END AS DanCena,
       CASE WHEN c.Sifra_Art IS NULL THEN 'N' ELSE 'D' END AS ImaZapis
FROM (SELECT 1) x
LEFT JOIN (SELECT p.Sifra_Art, p.Cena, p.DanCena FROM CeniPlanski p
           WHERE p.Sifra_Art = @Sifra_Art AND date(p.Vazi_Od) <= date(@Datum_Cena)
             AND p.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = CAST(@Sifra_Oe AS INTEGER))
           ORDER BY p.Vazi_Od DESC LIMIT 1) c ON 1 = 1;
