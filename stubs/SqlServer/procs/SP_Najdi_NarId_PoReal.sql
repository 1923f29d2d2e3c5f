-- Stand-in for SQL Server: procedure SP_Najdi_NarId_PoReal @DokrID, @Sifra_Art, @Kolic, @NarID
-- OUTPUT (UnvNarVoDokr.DajNarIdPoDokr; a-matdok's items, the orders a stored document realised):
-- the order whose item @Sifra_Art the document @DokrID realised (StaNaracReal), the one realised
-- by the quantity @Kolic first; 0 when none.
SELECT COALESCE((SELECT NarId FROM StaNaracReal
                 WHERE DokrId = CAST(@DokrID AS INTEGER) AND Sifra_Art = @Sifra_Art
                 ORDER BY CASE WHEN Kolic = CAST(@Kolic AS REAL) THEN 0 ELSE 1 END, NarId LIMIT 1), 0) AS NarID;
