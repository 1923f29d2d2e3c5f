-- Stand-in for SQL Server: procedure sp_BrisiProizvTrosFix, all the cost articles of semi-fixed cost
-- scheme @Proiz_Sema (a-semi_fix, BazaSemiFix: a delete, and before a changed scheme is saved again).
DELETE FROM ProizvTrosFix WHERE Proiz_Sema = @Proiz_Sema;
