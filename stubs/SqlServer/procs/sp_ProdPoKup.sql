-- Stand-in for SQL Server: procedure sp_ProdPoKup (IzvKomerc.ProdPoKup, a-prod_pokup_pomes): the
-- value of what went out to each buyer (@PoOeKup O: of each unit instead) from @Datum_Od to
-- @Datum_Do (document items VlIzl I of documents for buyers, TipDok.Sifra_Za @Sifra_Za, of type
-- @TipDokProd if given), month by month (M01 .. M12) with the total quantity and value; filtered
-- by unit, articles, buyers, group, subgroup, supplier (@Kto) and brand; in the order @Podred (A
-- name, otherwise code). Named only: @Kurs and @TipDok_Mat, sent by ObrExpPellaria's sales export alone,
-- a screen no menu code opens.
SELECT CASE @PoOeKup WHEN 'O' THEN CAST(s.Sifra_OE AS TEXT) ELSE COALESCE(s.Sifra_Kup, d.Sifra_Kup, '') END AS Sifra,
       COALESCE(CASE @PoOeKup WHEN 'O' THEN o.ImeOrg ELSE m.ImeKup END, '') AS Ime,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '01' THEN v.Vred ELSE 0 END), 2) AS M01,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '02' THEN v.Vred ELSE 0 END), 2) AS M02,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '03' THEN v.Vred ELSE 0 END), 2) AS M03,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '04' THEN v.Vred ELSE 0 END), 2) AS M04,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '05' THEN v.Vred ELSE 0 END), 2) AS M05,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '06' THEN v.Vred ELSE 0 END), 2) AS M06,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '07' THEN v.Vred ELSE 0 END), 2) AS M07,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '08' THEN v.Vred ELSE 0 END), 2) AS M08,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '09' THEN v.Vred ELSE 0 END), 2) AS M09,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '10' THEN v.Vred ELSE 0 END), 2) AS M10,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '11' THEN v.Vred ELSE 0 END), 2) AS M11,
       ROUND(SUM(CASE strftime('%m', s.Datum_Dok) WHEN '12' THEN v.Vred ELSE 0 END), 2) AS M12,
       SUM(s.Kolic) AS Kolic, ROUND(SUM(v.Vred), 2) AS Vrednost
FROM Stavr s
JOIN (SELECT s2.rowid AS rid, s2.Kolic * COALESCE(NULLIF(s2.DokCena, 0), s2.Cena) * (1 - COALESCE(s2.Uces, 0) / 100.0)
             / CASE WHEN s2.DanDokCena = 'D' THEN 1 + COALESCE(s2.POsn, 0) / 100.0 ELSE 1 END AS Vred FROM Stavr s2) v ON v.rid = s.rowid
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN TipDok t ON t.Sifra_dok = s.Sifra_Dok
LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
WHERE s.VlIzl = 'I'
  AND (@Sifra_Za IS NULL OR COALESCE(t.Sifra_Za, @Sifra_Za) = @Sifra_Za)
  AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
GROUP BY 1
ORDER BY CASE WHEN @Podred = 'A' THEN Ime END, Sifra;
