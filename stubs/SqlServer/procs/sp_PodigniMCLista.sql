-- Stand-in for SQL Server: procedure sp_PodigniMCLista @Sif_MCPozicija, @Br_MCLista: one value of
-- a merchandising position's list (a-mclisti, BazaMCLista).
SELECT * FROM MCLista WHERE Sif_MCPozicija = CAST(@Sif_MCPozicija AS INTEGER) AND Br_MCLista = @Br_MCLista;
