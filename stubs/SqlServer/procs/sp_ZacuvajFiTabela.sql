-- Stand-in for SQL Server: procedure sp_ZacuvajFiTabela (a-fitab): a new financial table's header.
INSERT INTO FiTabela (FiID, Ime, Ime2, Kto_Anal_Raspr, Egzaktno_KtoRaspr) VALUES (@FiID, @Ime, @Ime2, @Kto_Anal_Raspr, @Egzaktno_KtoRaspr);
