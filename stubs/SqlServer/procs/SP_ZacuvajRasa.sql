-- Stand-in for SQL Server: procedure SP_ZacuvajRasa, a new breed (a-rasa).
INSERT INTO Rasa (Sif_Rasa, ImeRasa) VALUES (@Sif_Rasa, @ImeRasa);
