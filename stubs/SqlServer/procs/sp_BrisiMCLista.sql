-- Stand-in for SQL Server: procedure sp_BrisiMCLista, a value of a merchandising position's list
-- removed (a-mclisti).
DELETE FROM MCLista WHERE Sif_MCPozicija = CAST(@Sif_MCPozicija AS INTEGER) AND Br_MCLista = @Br_MCLista;
