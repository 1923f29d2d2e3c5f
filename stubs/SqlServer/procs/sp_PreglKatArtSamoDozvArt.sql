-- Stand-in for SQL Server: procedure sp_PreglKatArtSamoDozvArt @Tip_DozvOrgArt, @strFiltri, @strFiltriSif
-- (TugaSifra.PrikMaticTab; every article field's list with Konfig tip_dozvorgart: only the articles
-- the user may work with): the articles the allowances of kind @Tip_DozvOrgArt (DozvOrgArt,
-- a-dozvorgart: by group GR, subgroup PODG, division DR1..DR5 or code range SIF) give the groups of
-- units (SGrOrg) of the units the login's roles have rights on (Korisnici, Kor_Grupa, PrivOrgTip),
-- or any group's when the roles are restricted to no unit; narrowed by the typed name (@strFiltri,
-- " LIKE N'text%'") or code (@strFiltriSif, " LIKE 'text%'" or " >= code"). The columns of the
-- article list in the list's order: code, name, unit, VAT rate, stock (Lanvenex), purchase,
-- wholesale and retail price.
SELECT k.Sifra_Art AS Sifra, k.ImeArt AS Ime_na_artikal, k.EdMera AS EdM, COALESCE(t.ProcOsn, 0) AS DDV,
       COALESCE((SELECT SUM(COALESCE(z.Vlez, 0) - COALESCE(z.Izlez, 0)) FROM Lanvenex z WHERE z.Sifra_Art = k.Sifra_Art), 0) AS Zaliha,
       k.Nabavna AS Nab_cena, k.DogCena AS Gol_cena, k.MalCena AS Mal_cena
FROM KatArt k LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE EXISTS (SELECT 1 FROM DozvOrgArt d
              WHERE (d.Sif_GrOrg IN (SELECT s.Sif_GrOrg FROM SGrOrg s WHERE s.Sifra_OE IN (
                        SELECT r.Sifra_Oe FROM PrivOrgTip r JOIN Kor_Grupa g ON g.Name = r.Sifra_GrKor
                        JOIN Korisnici u ON u.Sifra_Kor = g.Sifra_Kor WHERE u.Ime_Kor = @suser_sname))
                     OR NOT EXISTS (SELECT 1 FROM PrivOrgTip r JOIN Kor_Grupa g ON g.Name = r.Sifra_GrKor
                        JOIN Korisnici u ON u.Sifra_Kor = g.Sifra_Kor WHERE u.Ime_Kor = @suser_sname AND r.Sifra_Oe IS NOT NULL))
                AND ((@Tip_DozvOrgArt = 'GR' AND d.Sifra_Gr = p.Sifra_Gr)
                  OR (@Tip_DozvOrgArt = 'PODG' AND d.Sifra_Podg = k.Sifra_Podg)
                  OR (@Tip_DozvOrgArt = 'SIF' AND k.Sifra_Art BETWEEN d.Sifra_Od AND d.Sifra_Do)
                  OR (@Tip_DozvOrgArt LIKE 'DR_' AND CAST(d.Tuga_Sini AS INT) = CAST(CASE substr(@Tip_DozvOrgArt, 3, 1)
                        WHEN '1' THEN k.Drugo1 WHEN '2' THEN k.Drugo2 WHEN '3' THEN k.Drugo3 WHEN '4' THEN k.Drugo4 WHEN '5' THEN k.Drugo5 END AS INT))))
  AND (@strFiltri IS NULL OR k.ImeArt LIKE substr(@strFiltri, instr(@strFiltri, '''') + 1, length(@strFiltri) - instr(@strFiltri, '''') - 1))
  AND (@strFiltriSif IS NULL
       OR (instr(@strFiltriSif, '''') > 0 AND k.Sifra_Art LIKE substr(@strFiltriSif, instr(@strFiltriSif, '''') + 1, length(@strFiltriSif) - instr(@strFiltriSif, '''') - 1))
       OR (instr(@strFiltriSif, '>=') > 0 AND CAST(k.Sifra_Art AS INTEGER) >= CAST(trim(substr(@strFiltriSif, instr(@strFiltriSif, '>=') + 2)) AS INTEGER)))
ORDER BY k.Sifra_Art
LIMIT 1000;
