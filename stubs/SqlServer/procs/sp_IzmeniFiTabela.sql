-- Stand-in for SQL Server: procedure sp_IzmeniFiTabela (a-fitab): a financial table's header changed; its
-- rows are written again (sp_BrisiFi*, sp_ZacuvajFi*).
UPDATE FiTabela SET Ime = @Ime, Ime2 = @Ime2, Kto_Anal_Raspr = @Kto_Anal_Raspr, Egzaktno_KtoRaspr = @Egzaktno_KtoRaspr WHERE FiID = @FiID;
