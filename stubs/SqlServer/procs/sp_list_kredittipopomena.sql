-- Stand-in for SQL Server: procedure sp_list_kredittipopomena (a-kredittipopomena, the Pregled button:
-- IzvEdnost.PregKreditTipOpomena): every type of loan reminder (KreditTipOpomena).
SELECT Tip_Opomena, ImeTipOpomena FROM KreditTipOpomena ORDER BY Tip_Opomena;
