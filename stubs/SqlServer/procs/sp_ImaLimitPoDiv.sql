-- Stand-in for SQL Server: procedure sp_ImaLimitPoDiv @Sifra_Kup, @KlkRazlDiv OUTPUT (UnvFin; a-matdok
-- and the orders with Konfig LimitPoDiv D): for how many divisions the client has a credit limit
-- (KomLimitDiv).
SELECT COUNT(DISTINCT Sifra_Div) AS KlkRazlDiv FROM KomLimitDiv WHERE Sifra_Kup = @Sifra_Kup;
