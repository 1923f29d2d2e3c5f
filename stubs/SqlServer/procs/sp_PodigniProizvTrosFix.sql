-- Stand-in for SQL Server: procedure sp_PodigniProizvTrosFix, the cost articles of semi-fixed cost
-- scheme @Proiz_Sema with their names (a-semi_fix, BazaSemiFix.PodigniDodatno).
SELECT f.Sifra_Art, k.ImeArt, f.Cena, f.PoVodeckiArtikal
FROM ProizvTrosFix f LEFT JOIN KatArt k ON k.Sifra_Art = f.Sifra_Art
WHERE f.Proiz_Sema = @Proiz_Sema ORDER BY f.rowid;
