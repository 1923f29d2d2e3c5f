-- Stand-in for SQL Server: procedure sp_WHM_Kontrola_Pick_Desktop @Sifra_Oe_WHM, @MinZalPak,
-- @Kto, @Sifra_Div (a-wms-kritzal, IzvWHM.WMSKritZal): what each picking location (Lokac_Pick D)
-- of the warehouse unit holds of each article, in packages and quantity, where the packages are
-- fewer than @MinZalPak, from the warehouse items. With @Sifra_Div only that division's articles,
-- with @Kto only the articles of that supplier (KatArt.Kto).
SELECT m.Sifra_Art, k.ImeArt, k.EdMera, l.Lokac_ID, l.Lokac_Ime, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Paketi ELSE m.Paketi END) AS Paketi, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Kolic,
       @MinZalPak AS MinZalPak
FROM WhmLokacija l JOIN MagStavr m ON m.Sifra_Oe_WHM = l.Sifra_Oe AND m.Lokacija = l.Lokac_ID
     LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
WHERE l.Sifra_Oe = @Sifra_Oe_WHM AND l.Lokac_Pick = 'D'
  AND (@Sifra_Div IS NULL OR k.sifra_div = @Sifra_Div) AND (@Kto IS NULL OR k.Kto = @Kto)
GROUP BY m.Sifra_Art, k.ImeArt, k.EdMera, l.Lokac_ID, l.Lokac_Ime
HAVING SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Paketi ELSE m.Paketi END) < @MinZalPak
ORDER BY l.Lokac_ID, m.Sifra_Art;
