-- Stand-in for SQL Server: procedure sp_Pregl_CenGrOrg, prices per group of organizational units
-- (a-ceni_po_grorged, IzvMater.CeniPoGOrged): each article's price in the group @Sif_GrOrg with the
-- article's purchase price and the margin over it, within the article range, group and subgroup given.
SELECT c.Sif_GrOrg, g.Ime_GrOrg, c.Sifra_Art, k.ImeArt, k.Sifra_Podg, k.Sifra_Tar, c.Cena, c.Dozv, k.Nabavna,
    CASE WHEN COALESCE(k.Nabavna, 0) = 0 THEN 0 ELSE round((1.0 * c.Cena / k.Nabavna - 1) * 100, 2) END AS Marza
FROM CenGrOrg c JOIN KatArt k ON k.Sifra_Art = c.Sifra_Art LEFT JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE (COALESCE(rtrim(@Sif_GrOrg), '') = '' OR c.Sif_GrOrg = rtrim(@Sif_GrOrg))
    AND (@Sifra_Od IS NULL OR c.Sifra_Art >= rtrim(@Sifra_Od)) AND (@Sifra_Do IS NULL OR c.Sifra_Art <= rtrim(@Sifra_Do))
    AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = rtrim(@Sifra_Podg)) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = rtrim(@Sifra_Gr))
ORDER BY c.Sif_GrOrg, c.Sifra_Art;
