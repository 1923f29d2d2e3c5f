-- Stand-in for SQL Server: procedure sp_BrisiSSCC_Artikli (BazaDokRabNal with Konfig
-- dalissccpovekeartpriem: a work order's receipt saved again or deleted): removes the article rows
-- of the document's pallet @SSCC_Oznaka from SSCC_Artikli.
DELETE FROM SSCC_Artikli WHERE SSCC_Oznaka = @SSCC_Oznaka;
