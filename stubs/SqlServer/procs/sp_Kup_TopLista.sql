-- Stand-in for SQL Server: procedure sp_Kup_TopLista (IzvKomerc.TopListi, the top list of buyers:
-- a-toplistakup): the clients whose documents took goods out (items VlIzl I with a client, returns
-- negative) in the period, with how many documents, the quantity and the value, filtered by unit,
-- articles and clients; @Kolku keeps the first ones in the order @Podred: S code, A name,
-- 1 documents, 2 quantity, anything else value.
SELECT s.Sifra_Kup, m.ImeKup, m.SMesto, COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrIzlezi, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)), 2) AS Vrednost
FROM Stavr s
JOIN Komint m ON m.Sifra_Kup = s.Sifra_Kup
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
GROUP BY s.Sifra_Kup
ORDER BY CASE @Podred WHEN 'S' THEN s.Sifra_Kup WHEN 'A' THEN m.ImeKup END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) WHEN '2' THEN -SUM(s.Kolic)
              ELSE -SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)) END
LIMIT COALESCE(@Kolku, -1);
