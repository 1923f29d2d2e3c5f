-- Stand-in for SQL Server: procedure SP_IzmeniRasa, a breed's name changed (a-rasa).
UPDATE Rasa SET ImeRasa = @ImeRasa WHERE Sif_Rasa = @Sif_Rasa;
