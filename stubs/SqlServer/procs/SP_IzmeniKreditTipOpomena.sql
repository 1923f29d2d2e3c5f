-- Stand-in for SQL Server: procedure SP_IzmeniKreditTipOpomena: a changed kind of reminder for loans (a-kredittipopomena).
UPDATE KreditTipOpomena SET ImeTipOpomena = @ImeTipOpomena WHERE Tip_Opomena = CAST(@Tip_Opomena AS INTEGER);
