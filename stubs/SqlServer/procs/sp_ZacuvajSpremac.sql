-- Stand-in for SQL Server: procedure sp_ZacuvajSpremac, a new preparer (a-spremac, BazaSpremac).
INSERT INTO Spremac (Sif_Spremac, ImeSpremac) VALUES (rtrim(@Sif_Spremac), @ImeSpremac);
