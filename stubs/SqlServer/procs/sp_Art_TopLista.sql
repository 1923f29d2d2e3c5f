-- Stand-in for SQL Server: procedure sp_Art_TopLista (IzvKomerc.TopListi, the top list of articles:
-- a-toplistavred, a-toprealiz): the articles that went out of the units (document items VlIzl I,
-- returns negative) in the period, with how many documents, the quantity and the value (price
-- less discount), filtered by unit, articles, clients, subgroup and group; @Kolku keeps the first
-- ones in the order @Podred: S code, A name, 1 documents, 2 quantity, anything else value.
SELECT s.Sifra_Art, k.ImeArt, k.EdMera, COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrIzlezi, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)), 2) AS Vrednost
FROM Stavr s
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
GROUP BY s.Sifra_Art
ORDER BY CASE @Podred WHEN 'S' THEN s.Sifra_Art WHEN 'A' THEN k.ImeArt END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) WHEN '2' THEN -SUM(s.Kolic)
              ELSE -SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)) END
LIMIT COALESCE(@Kolku, -1);
