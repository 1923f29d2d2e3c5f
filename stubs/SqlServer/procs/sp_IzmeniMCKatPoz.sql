-- Stand-in for SQL Server: procedure sp_IzmeniMCKatPoz, a merchandising position changed
-- (a-mcpozicii).
UPDATE MCKatPozicija SET ImeMCPozicija = @ImeMCPozicija, SkrImeMCPozicija = @SkrImeMCPozicija, Tip = @Tip,
    DozvVredC = @DozvVredC, DozvVredNOd = @DozvVredNOd, DozvVredNDo = @DozvVredNDo
WHERE Sif_MCPozicija = CAST(@Sif_MCPozicija AS INTEGER);
