-- Stand-in for SQL Server: procedure sp_902 @Sifra_oe, @Sifra_art, @KrCena, @DanKrCena, @Datum_Dok,
-- @Akciska_Prod (ObrPromCena, ObrPromCeniGrupno): a new price of the article in the unit. The change
-- is kept as a price change of type 902 (RazlCeni, which the labels and the price-change list read):
-- its number in the unit, the stock it applies to, the old and the new price. The change holds for
-- that unit only: a unit's current price is its change saved last (RazlCeni, by its RDokID), else the
-- article's own price (KatArt.Cena), as SP_lanvenex_opsiren and the stock and label procedures read it.
INSERT INTO RazlCeni (Sifra_OE, Sifra_Razl, Broj_Razl, Datum_Razl, Sifra_Art, Kolic, PocetnaCena, KrajnaCena)
SELECT CAST(@Sifra_oe AS INTEGER), '902',
       (SELECT IFNULL(MAX(Broj_Razl), 0) + 1 FROM RazlCeni WHERE Sifra_OE = CAST(@Sifra_oe AS INTEGER) AND Sifra_Razl = '902'),
       @Datum_Dok, k.Sifra_Art,
       (SELECT IFNULL(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END), 0) FROM Stavr s
        WHERE s.Sifra_Art = k.Sifra_Art AND s.Sifra_OE = CAST(@Sifra_oe AS INTEGER)),
       COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_oe AS INTEGER) AND r.Sifra_Art = k.Sifra_Art
                 ORDER BY r.RDokID DESC LIMIT 1), k.Cena), @KrCena
FROM KatArt k WHERE k.Sifra_Art = @Sifra_art;
