-- Stand-in for SQL Server: procedure sp_BrisiStaNaracReal_PoDokrId @DokrId (BazaDokr.DodBrs: a
-- document's deletion, and a change before its items are written again): the realisation rows of
-- the orders' items this document was made from (StaNaracReal by DokrId) are deleted, and those
-- orders' marks follow what is left: an item's realised quantity (Realiz_Kolic) and Realiziran
-- (D all of it, P part, N none), the order's Realiziran (D all its items, P some, N none).
UPDATE StaNaracki SET Realiz_Kolic = (SELECT IFNULL(SUM(r.Kolic), 0) FROM StaNaracReal r
    WHERE r.NarId = StaNaracki.NarID AND r.Sifra_Art = StaNaracki.Sifra_Art AND NOT IFNULL(r.DokrId = @DokrId, 0))
WHERE NarID IN (SELECT NarId FROM StaNaracReal WHERE DokrId = @DokrId);
UPDATE StaNaracki SET Realiziran = CASE WHEN Realiz_Kolic >= Kolic AND Realiz_Kolic > 0 THEN 'D' WHEN Realiz_Kolic > 0 THEN 'P' ELSE 'N' END
WHERE NarID IN (SELECT NarId FROM StaNaracReal WHERE DokrId = @DokrId);
UPDATE Naracki SET Realiziran = CASE
        WHEN NOT EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = Naracki.NarID AND IFNULL(s.Realiziran, 'N') <> 'D') THEN 'D'
        WHEN EXISTS (SELECT 1 FROM StaNaracki s WHERE s.NarID = Naracki.NarID AND s.Realiziran IN ('D', 'P')) THEN 'P'
        ELSE 'N' END
WHERE NarID IN (SELECT NarId FROM StaNaracReal WHERE DokrId = @DokrId);
DELETE FROM StaNaracReal WHERE DokrId = @DokrId;
