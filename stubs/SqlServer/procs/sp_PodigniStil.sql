-- Stand-in for SQL Server: procedure sp_PodigniStil @Sifra_Stil (BazaStilovi.ParamPodigni, a-stilovi;
-- IzvMatic.PreglStilovi, the screen's list, sends no code): the style of that code from Stil, or
-- every style in code order when no code is sent.
SELECT Sifra_Stil, ImeStil FROM Stil WHERE @Sifra_Stil IS NULL OR Sifra_Stil = rtrim(@Sifra_Stil) ORDER BY Sifra_Stil;
