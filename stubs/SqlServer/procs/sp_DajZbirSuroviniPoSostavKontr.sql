-- Stand-in for SQL Server: procedure sp_DajZbirSuroviniPoSostavKontr, the materials the planned
-- finished articles need (MaskPlanPro cmdPoRecept): each row of ##TmpSurPoSKontr (article, recipe,
-- quantity) takes its recipe's materials in SostavKontr for that quantity (Ima_Kolic for a batch of
-- Za_Kolku), summed by material, with its name and unit.
SELECT s.Sifra_Sur, k.ImeArt, k.EdMera, SUM(s.Ima_Kolic * t.Kolic / s.Za_Kolku) AS Kolic
FROM [##TmpSurPoSKontr] t JOIN SostavKontr s ON s.Sifra_Art = t.Sifra_Art AND s.KontrSer = t.Kontr
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Sur
GROUP BY s.Sifra_Sur, k.ImeArt, k.EdMera ORDER BY s.Sifra_Sur;
