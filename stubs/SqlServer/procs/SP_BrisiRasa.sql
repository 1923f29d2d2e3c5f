-- Stand-in for SQL Server: procedure SP_BrisiRasa, a breed deleted (a-rasa).
DELETE FROM Rasa WHERE Sif_Rasa = @Sif_Rasa;
