-- Stand-in for SQL Server: procedure sp_Vrzi_Nar_Dokr @DokrID, @NarID (UnvNarForm.DodajNarRealDok;
-- a-magstavr's save of a document made from an order, before the order is closed): the order @NarID
-- is tied to the document that realised it (Naracki.DokrID).
UPDATE Naracki SET DokrID = CAST(@DokrID AS INTEGER) WHERE NarID = CAST(@NarID AS INTEGER);
