-- Stand-in for SQL Server: procedure sp_Pregl_Ambalaza_KupDob (a-sost_ambkup, a-zbpr_ambkup:
-- IzvMater.SostGAmb by partner): the packaging of the catalogue (KatAmb, moved on documents under its
-- code as an article; @Sifra_Amb one of them) each partner holds up to @Datum (all dates without it)
-- in a unit or a group of units: what went out to it (Izlez), what came back (Vlez) and the balance
-- (SostAmb). @KupDob 'D' takes the suppliers' side
-- (what came in less what went back), otherwise the buyers'. @TipKup (quoted list of client types),
-- @KDrugo1..7 and @Sifra_Pat filter the partners. @Amb_GAmb is always 'A' (the catalogue's packaging,
-- the only kind the stand-in keeps).
SELECT d.Sifra_Kup, k.ImeKup, s.Sifra_Art AS Sifra_Amb, a.ImeAmb,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) * CASE WHEN @KupDob = 'D' THEN -1 ELSE 1 END AS SostAmb
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_Kup IS NOT NULL
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Koi_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
  AND (@Sifra_Amb IS NULL OR s.Sifra_Art = @Sifra_Amb)
  AND (@Datum IS NULL OR date(d.Datum_dok) <= date(@Datum))
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
  AND (@KDrugo1 IS NULL OR k.Kdrugo1 = @KDrugo1) AND (@KDrugo2 IS NULL OR k.Kdrugo2 = @KDrugo2)
  AND (@KDrugo3 IS NULL OR k.Kdrugo3 = @KDrugo3) AND (@KDrugo4 IS NULL OR k.Kdrugo4 = @KDrugo4)
  AND (@KDrugo5 IS NULL OR k.Kdrugo5 = @KDrugo5) AND (@KDrugo6 IS NULL OR k.Kdrugo6 = @KDrugo6)
  AND (@KDrugo7 IS NULL OR k.Kdrugo7 = @KDrugo7)
  AND (@TipKup IS NULL OR instr(@TipKup, '''' || IFNULL(k.TipKup, '') || '''') > 0)
GROUP BY d.Sifra_Kup, s.Sifra_Art
ORDER BY d.Sifra_Kup, s.Sifra_Art;
