-- Stand-in for SQL Server: procedure sp_ZalKontrSer @sifra_oe, @Sifra_Art, @KojaZal (UnvRokKontr.NajdiKontrSer;
-- a-matdok filled from an order proposing the lots of its items, MaskDokrStavki.PredloziKontrBr, and
-- ObrVnesFaktOdLenta): the stock of article @Sifra_Art in unit @sifra_oe per lot (Stavr.KontrSer, in
-- less out), lots with stock only, the oldest lot first, with the article's lot-control flag
-- (KatArt.RokKontrDali) that decides whether the lots count.
SELECT s.KontrSer AS KontrSer,
       SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE 0 END) AS Zaliha,
       k.RokKontrDali AS RokKontrDali
FROM Stavr s JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_OE = CAST(@sifra_oe AS INTEGER) AND s.Sifra_Art = @Sifra_Art AND COALESCE(s.KontrSer, '') <> ''
GROUP BY s.KontrSer, k.RokKontrDali
HAVING SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE 0 END) > 0
ORDER BY MIN(s.Datum_Dok), s.KontrSer;
