-- Stand-in for SQL Server: procedure sp_Pregl_Karakt (a-karakt, MaskKarakt's Pregled button,
-- IzvMatic.PreglKarakt): the characteristics of articles (Karakterist) with their short mark, decimals
-- and default value, by code.
SELECT Sifra_Karakt, ImeKarakt, SkrOzn, MaxDec, DefVredn FROM Karakterist ORDER BY Sifra_Karakt;
