-- Stand-in for SQL Server: procedure sp_PromOptZalPoOe (a-optzal_oe_oe, ObrPromOptZalPoOe): sets
-- the minimum, maximum and optimal stock given (a level not given stays) in unit @Sifra_OE for the
-- articles of subgroup @Sifra_Podg, supplier @Sifra_Kup (the article's Kto) and codes
-- @Sifra_Art_Od to @Sifra_Art_Do; articles without levels in the unit get them.
INSERT INTO OptZalPoOe (Sifra_Art, Sifra_OE, Dozvoleno, MinZal, MaxZal, OptZal, MustStock)
SELECT a.Sifra_Art, @Sifra_OE, 'D', 0, 0, 0, 0 FROM KatArt a
WHERE (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Kup IS NULL OR a.Kto = @Sifra_Kup)
  AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND NOT EXISTS (SELECT 1 FROM OptZalPoOe n WHERE n.Sifra_Art = a.Sifra_Art AND n.Sifra_OE = @Sifra_OE);
UPDATE OptZalPoOe SET MinZal = IFNULL(@MinZal, MinZal), MaxZal = IFNULL(@MaxZal, MaxZal), OptZal = IFNULL(@OptZal, OptZal)
WHERE Sifra_OE = @Sifra_OE AND Sifra_Art IN (
    SELECT a.Sifra_Art FROM KatArt a
    WHERE (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Kup IS NULL OR a.Kto = @Sifra_Kup)
      AND (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do));
