-- Stand-in for SQL Server: procedure sp_PodigniKatKarakt @Sifra_Art: the article's characteristics
-- (code and text), in code order.
SELECT Sifra_Karakt, Karakt FROM KatKarakt WHERE Sifra_Art = @Sifra_Art ORDER BY Sifra_Karakt;
