-- Stand-in for SQL Server: procedure sp_ProdIZalPoOEZaArt @Sifra_Art, @Datum_Od, @Datum_Do (a-podg_narac's
-- list, a click on an article's stock column "vkzal": IzvPopis.ProdIZalPoOEZaArt): the article in each
-- unit that moved it: what went out (document items, Stavr, VlIzl 'I') from @Datum_Od to @Datum_Do
-- and its value, and the unit's stock at @Datum_Do (in less out up to then).
SELECT s.Sifra_OE, o.ImeOrg, s.Sifra_Art, a.ImeArt, a.EdMera,
       SUM(CASE WHEN s.VlIzl = 'I' AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) THEN s.Kolic ELSE 0 END) AS Prodazba,
       ROUND(SUM(CASE WHEN s.VlIzl = 'I' AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od))
                      THEN s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) ELSE 0 END), 2) AS Vrednost,
       SUM(CASE WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE s.Kolic END) AS Zaliha
FROM Stavr s LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE s.Sifra_Art = @Sifra_Art AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
GROUP BY s.Sifra_OE, o.ImeOrg, s.Sifra_Art, a.ImeArt, a.EdMera
ORDER BY s.Sifra_OE;
