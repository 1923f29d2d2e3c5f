-- Stand-in for SQL Server: procedure sp_IzmeniMCLista, a value of a merchandising position's list
-- changed (a-mclisti).
UPDATE MCLista SET ImeMCLista = @ImeMCLista, SkrImeMCLista = @SkrImeMCLista, Rbr = @Rbr, Aktiven = @Aktiven
WHERE Sif_MCPozicija = CAST(@Sif_MCPozicija AS INTEGER) AND Br_MCLista = @Br_MCLista;
