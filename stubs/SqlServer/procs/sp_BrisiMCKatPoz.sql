-- Stand-in for SQL Server: procedure sp_BrisiMCKatPoz, a merchandising position removed
-- (a-mcpozicii).
DELETE FROM MCKatPozicija WHERE Sif_MCPozicija = CAST(@Sif_MCPozicija AS INTEGER);
