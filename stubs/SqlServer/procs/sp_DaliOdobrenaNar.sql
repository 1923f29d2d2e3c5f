-- Stand-in for SQL Server: procedure sp_DaliOdobrenaNar (a-podelnar, ObrPodelNar.DaliOdobrenaNaracka: only
-- an approved order may be split): the order's NarID when it is approved, its status (Naracki.Stat_Nar,
-- which the order confirmation a-potv_narac sets to R, O or N) being 'O'.
SELECT NarID FROM Naracki WHERE NarID = @NarID AND Stat_Nar = 'O';
