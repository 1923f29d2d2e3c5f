-- Stand-in for SQL Server: procedure SP_ZapisiDokr_NarId_Zatv @DokrId, @NarId_Zatv
-- (UnvNarVoDokr.VrziVoDokNarZatv; a-matdok, a document filled from an order group's items
-- (MaskDokr "zatvori stavki od naracki"): the order made of the document's items is written to the
-- document, Dokr.NarId_Zatv.
UPDATE Dokr SET NarId_Zatv = CAST(@NarId_Zatv AS INTEGER) WHERE DokrID = CAST(@DokrId AS INTEGER);
SELECT CASE WHEN changes() = 0 THEN 1 ELSE 0 END AS RETURN_VALUE;
