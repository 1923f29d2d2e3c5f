-- Stand-in for SQL Server: procedure SP_PodigniCenaZaGrOrg @sifra_oe, @sifra_art, @cena OUTPUT,
-- @dozvoleno OUTPUT, @aktivna OUTPUT, @OptDozvoleno OUTPUT (MaskDokrStavki.OdrProvFixCenaTX,
-- a-matdok with Konfig cena_grupa_predl D: an item's proposed price): the article's price in the
-- group of units the unit belongs to (CenGrOrg by SGrOrg; an active group first), whether it is
-- allowed there (CenGrOrg.Dozv) and the group is active (GrOrg.Aktivna); and whether the unit
-- may keep the article (OptZalPoOe.Dozvoleno). No price leaves @cena NULL.
SELECT (SELECT c.Cena FROM CenGrOrg c JOIN SGrOrg s ON s.Sif_GrOrg = c.Sif_GrOrg LEFT JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
        WHERE s.Sifra_OE = CAST(@sifra_oe AS INT) AND c.Sifra_Art = rtrim(@sifra_art)
        ORDER BY IFNULL(g.Aktivna, 'D') = 'D' DESC, c.Sif_GrOrg LIMIT 1) AS cena,
       (SELECT c.Dozv FROM CenGrOrg c JOIN SGrOrg s ON s.Sif_GrOrg = c.Sif_GrOrg LEFT JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
        WHERE s.Sifra_OE = CAST(@sifra_oe AS INT) AND c.Sifra_Art = rtrim(@sifra_art)
        ORDER BY IFNULL(g.Aktivna, 'D') = 'D' DESC, c.Sif_GrOrg LIMIT 1) AS dozvoleno,
       (SELECT g.Aktivna FROM CenGrOrg c JOIN SGrOrg s ON s.Sif_GrOrg = c.Sif_GrOrg LEFT JOIN GrOrg g ON g.Sif_GrOrg = c.Sif_GrOrg
        WHERE s.Sifra_OE = CAST(@sifra_oe AS INT) AND c.Sifra_Art = rtrim(@sifra_art)
        ORDER BY IFNULL(g.Aktivna, 'D') = 'D' DESC, c.Sif_GrOrg LIMIT 1) AS aktivna,
       (SELECT o.Dozvoleno FROM OptZalPoOe o WHERE o.Sifra_OE = CAST(@sifra_oe AS INT) AND o.Sifra_Art = rtrim(@sifra_art)) AS OptDozvoleno;
