-- Stand-in for SQL Server: procedure sp_ZacuvajMCLista, a new value of a merchandising position's
-- list (a-mclisti): its name, short name, order and whether it is in use.
INSERT INTO MCLista (Sif_MCPozicija, Br_MCLista, ImeMCLista, SkrImeMCLista, Rbr, Aktiven)
VALUES (CAST(@Sif_MCPozicija AS INTEGER), @Br_MCLista, @ImeMCLista, @SkrImeMCLista, @Rbr, @Aktiven);
