-- Stand-in for SQL Server: procedure sp_IzmeniSpremac, a preparer's new name (a-spremac, BazaSpremac).
UPDATE Spremac SET ImeSpremac = @ImeSpremac WHERE Sif_Spremac = rtrim(@Sif_Spremac);
