-- Stand-in for SQL Server: procedure sp_ZacuvajMCKatPoz, a new merchandising position
-- (a-mcpozicii): its name, short name, kind (I number, C text) and the values it allows.
INSERT INTO MCKatPozicija (Sif_MCPozicija, ImeMCPozicija, SkrImeMCPozicija, Tip, DozvVredC, DozvVredNOd, DozvVredNDo)
VALUES (CAST(@Sif_MCPozicija AS INTEGER), @ImeMCPozicija, @SkrImeMCPozicija, @Tip, @DozvVredC, @DozvVredNOd, @DozvVredNDo);
