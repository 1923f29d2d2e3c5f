-- Stand-in for SQL Server: procedure SP_RealStaNarac @sifra_oe, @sifra_nar, @broj_nar, @sifra_art,
-- @realiziran, @realiz_kolic (UnvMater.StaviReal_1_StaNarac; a-matdok saving a document made from an
-- order closed item by item (Konfig ParcZatvNar D, or the order type's way of closing E / D / C),
-- a-devkalk, a-devfra): the order's item of article @sifra_art gets its realised state and quantity
-- (StaNaracki.Realiziran, Realiz_Kolic); an article the order lacks changes nothing.
UPDATE StaNaracki SET Realiziran = @realiziran, Realiz_Kolic = CAST(@realiz_kolic AS REAL)
WHERE Sifra_Art = @sifra_art
  AND NarID IN (SELECT NarID FROM Naracki WHERE Sifra_oe = CAST(@sifra_oe AS INTEGER)
                AND Sifra_nar = CAST(@sifra_nar AS INTEGER) AND Broj_nar = CAST(@broj_nar AS INTEGER));
