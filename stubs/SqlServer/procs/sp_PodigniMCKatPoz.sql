-- Stand-in for SQL Server: procedure sp_PodigniMCKatPoz @Sif_MCPozicija: one merchandising
-- position (a-mcpozicii, BazaMCKatPoz).
SELECT * FROM MCKatPozicija WHERE Sif_MCPozicija = CAST(@Sif_MCPozicija AS INTEGER);
