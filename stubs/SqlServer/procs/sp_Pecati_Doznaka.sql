-- Stand-in for SQL Server: procedure sp_Pecati_Doznaka (IzvVirmani.PecDoznaka, a-1450's print of a
-- payment order abroad, MaskDoznaki): the stored order number @Broj_Doznaka with every column of
-- Doznaki that the form prints.
SELECT * FROM Doznaki WHERE Broj_Doznaka = @Broj_Doznaka;
