-- Stand-in for SQL Server: procedure SP_Daj_Param_NarStv @sifra_oe, @sifra_art, @BarKod OUTPUT,
-- @NekojPodat OUTPUT, @DispoZal OUTPUT (UnvMater.NarStavDodParam; the orders' items, MaskNarStavki,
-- with Konfig dm5 D or upmal D): the article's barcode (KatArt.Nom), its catalogue number
-- (KatArt.alt_ime2) and what unit @sifra_oe's orders still hold of it, ordered less realised
-- (StaNaracki of the unit's orders not realised in full).
SELECT k.Nom AS BarKod, k.alt_ime2 AS NekojPodat,
       COALESCE((SELECT SUM(s.Kolic - COALESCE(s.Realiz_Kolic, 0))
                 FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID
                 WHERE n.Sifra_oe = CAST(@sifra_oe AS INTEGER) AND s.Sifra_Art = k.Sifra_Art
                   AND COALESCE(n.Realiziran, 'N') <> 'D' AND COALESCE(s.Realiziran, 'N') <> 'D'), 0) AS DispoZal
FROM KatArt k WHERE k.Sifra_Art = @sifra_art;
