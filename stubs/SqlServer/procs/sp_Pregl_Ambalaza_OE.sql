-- Stand-in for SQL Server: procedure sp_Pregl_Ambalaza_OE (a-zbpr_amboe, a-sost_amboe: IzvMater.SostGAmb
-- by unit): the packaging of the catalogue (KatAmb, moved on documents under its code as an article;
-- @Sifra_Amb one of them) each unit (@Sifra_OE, or the units of group @Koi_OE) moved with partners up
-- to @Datum (all dates without it): what went out (Izlez), what came back (Vlez) and what is out at
-- the partners (SostAmb); @KojIzv 'D' takes the suppliers' side (what came in less what went back),
-- 'K' only the buyers' documents (Sifra_Za 1), 'D' only the suppliers' (Sifra_Za 2), otherwise all.
-- @VkluciAmbOdDok 'D' also counts the full packaging: the packages (BrAmbal) of the goods' lines under
-- the article's packaging (KatArt.Sifra_Amb). @Amb_GAmb is always 'A' (the catalogue's packaging, the
-- only kind the stand-in keeps).
SELECT d.Sifra_oe AS Sifra_OE, o.ImeOrg, s.Sifra_Art AS Sifra_Amb, a.ImeAmb,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) * CASE WHEN @KojIzv = 'D' THEN -1 ELSE 1 END AS SostAmb
FROM (SELECT DokrID, Sifra_Art, Kolic FROM Stavr
      UNION ALL SELECT g.DokrID, ka.Sifra_Amb, g.BrAmbal FROM Stavr g JOIN KatArt ka ON ka.Sifra_Art = g.Sifra_Art
      WHERE @VkluciAmbOdDok = 'D' AND IFNULL(g.BrAmbal, 0) <> 0) s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
LEFT JOIN OrgEd o ON o.Sifra_OE = d.Sifra_oe
WHERE d.Sifra_Kup IS NOT NULL
  AND (IFNULL(@KojIzv, '') NOT IN ('D', 'K') OR d.Sifra_Za = CASE WHEN @KojIzv = 'D' THEN '2' ELSE '1' END)
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Koi_OE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Koi_OE))
  AND (@Sifra_Amb IS NULL OR s.Sifra_Art = @Sifra_Amb)
  AND (@Datum IS NULL OR date(d.Datum_dok) <= date(@Datum))
GROUP BY d.Sifra_oe, s.Sifra_Art
ORDER BY d.Sifra_oe, s.Sifra_Art;
