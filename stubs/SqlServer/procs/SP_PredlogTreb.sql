-- Stand-in for SQL Server: procedure SP_PredlogTreb @Sifra_Oe_Dava, @Sifra_Oe_Prima, @MinMaxOptPod,
-- @MinMaxOptDo (MaskDokrStavki.ZemiPoOptZal, a-matdok: Alt+O or "avt. treb." in a new transfer):
-- the articles whose stock in the receiving unit (the stored items, ZalihaNivoa) is below its
-- level @MinMaxOptPod (M minimum, O optimal, X maximum; OptZalPoOe), each with the quantity that
-- brings it up to the level @MinMaxOptDo.
SELECT z.Sifra_Art, z.ImeArt,
       CASE @MinMaxOptDo WHEN 'M' THEN z.MinZal WHEN 'O' THEN z.OptZal ELSE z.MaxZal END - z.Zaliha AS Predlog
FROM ZalihaNivoa z
WHERE z.Sifra_OE = CAST(@Sifra_Oe_Prima AS INT) AND z.ImaNivoa
  AND z.Zaliha < CASE @MinMaxOptPod WHEN 'O' THEN z.OptZal WHEN 'X' THEN z.MaxZal ELSE z.MinZal END
  AND CASE @MinMaxOptDo WHEN 'M' THEN z.MinZal WHEN 'O' THEN z.OptZal ELSE z.MaxZal END - z.Zaliha > 0
ORDER BY z.Sifra_Art;
