-- Stand-in for SQL Server: procedure SP_ZacuvajKreditTipOpomena: a new kind of reminder for loans (a-kredittipopomena).
INSERT INTO KreditTipOpomena (Tip_Opomena, ImeTipOpomena) VALUES (CAST(@Tip_Opomena AS INTEGER), @ImeTipOpomena);
