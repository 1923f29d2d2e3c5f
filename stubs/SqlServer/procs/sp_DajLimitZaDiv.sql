-- Stand-in for SQL Server: procedure sp_DajLimitZaDiv @Sifra_Kup, @Sifra_Div, @Limit OUTPUT, @Saldo
-- OUTPUT (UnvFin.DajLimitZaDivizija; the orders' limit check per division): the client's limit for
-- the division (KomLimitDiv) and its balance, debit less credit, of its documents of that division
-- (KomintDok).
SELECT COALESCE((SELECT SUM(Iznos) FROM KomLimitDiv WHERE Sifra_Kup = @Sifra_Kup AND Sifra_Div = @Sifra_Div), 0) AS [Limit],
       COALESCE((SELECT SUM(Dolzi - Pobaruva) FROM KomintDok WHERE Sifra_Kup = @Sifra_Kup AND Sifra_Div = @Sifra_Div), 0) AS Saldo;
