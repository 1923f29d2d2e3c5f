-- Stand-in for SQL Server: procedure sp_ZalKontrSer_Grupa (with Konfig aviclab 'D', units 1 and 101 pool
-- their stock: the control (serial) number choice of a document item, NorrelorKontrBroj and
-- UnvRokKontr.NajdiKontrSer): the stock of article @sifra_art by control number (Stavr.KontrSer, in less
-- out) over the units of @sifra_oe_List ("1,101"); @kojazal 'S' lists every control number with items,
-- 'P' those in stock. By control number.
SELECT s.KontrSer, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha
FROM Stavr s
WHERE s.Sifra_Art = @sifra_art AND IFNULL(s.KontrSer, '') <> ''
  AND ',' || replace(@sifra_oe_List, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%'
GROUP BY s.KontrSer
HAVING IFNULL(@kojazal, 'S') <> 'P' OR Zaliha > 0
ORDER BY s.KontrSer;
