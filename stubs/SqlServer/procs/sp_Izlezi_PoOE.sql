-- Stand-in for SQL Server: procedure sp_Izlezi_PoOE (the subreport of IzvKomerc.TopOrgEd,
-- a-toplistaorg): every kind of document that took goods out of each unit (document items VlIzl
-- I) from @Datum_Od to @Datum_Do, with its documents, quantity and value, filtered by unit,
-- articles, buyers, group, subgroup and brand.
SELECT s.Sifra_OE AS Sifra_OE, s.Sifra_Dok AS Sifra_Dok, COALESCE(t.ImeDok, '') AS ImeDok,
       COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrDok, SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Vrednost
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN TipDok t ON t.Sifra_dok = s.Sifra_Dok
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
GROUP BY s.Sifra_OE, s.Sifra_Dok
ORDER BY s.Sifra_OE, s.Sifra_Dok;
