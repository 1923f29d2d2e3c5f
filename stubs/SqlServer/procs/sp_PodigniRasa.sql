-- Stand-in for SQL Server: procedure sp_PodigniRasa, a breed by its code (a-rasa, BazaRasa).
SELECT Sif_Rasa, ImeRasa FROM Rasa WHERE (@Sif_Rasa IS NULL OR Sif_Rasa = @Sif_Rasa);
