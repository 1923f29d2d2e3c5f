-- Stand-in for SQL Server: procedure sp_IzmeniSSCC (BazaDokRabNal with Konfig dalissccedenartpriem or
-- dalissccpovekeartpriem: a work order's receipt saved marks its pallet used, D; deleted, unused, N):
-- pallet @SSCC_Oznaka in SSCC (the marks given out, sp_ZacuvajSSCC) takes the state @Upotreben.
UPDATE SSCC SET Upotreben = @Upotreben WHERE SSCC_Oznaka = @SSCC_Oznaka;
