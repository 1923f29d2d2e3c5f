-- Stand-in for SQL Server: procedure sp_Sost_Ambalaza_Oe_KupDob (a-popis_amb, ObrPopisAmbalaza): the
-- packaging (KatAmb, moved on documents under its code as an article) that partner @Sifra_Kup (site
-- @Sifra_Obj) holds from unit @Sifra_Oe up to @Datum: what went out less what came back (SostAmb);
-- @KupDob 'D' the suppliers' side (what came in less what went back, Sifra_Za 2).
SELECT s.Sifra_Art AS Sifra_Amb, a.ImeAmb,
       SUM(CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE -s.Kolic END) * CASE WHEN @KupDob = 'D' THEN -1 ELSE 1 END AS SostAmb
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatAmb a ON a.Sifra_Amb = s.Sifra_Art
WHERE d.Sifra_Kup = rtrim(@Sifra_Kup) AND d.Sifra_oe = CAST(@Sifra_Oe AS INTEGER)
  AND ((@KupDob = 'D' AND d.Sifra_Za = '2') OR (IFNULL(@KupDob, 'K') <> 'D' AND IFNULL(d.Sifra_Za, '1') <> '2'))
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND date(d.Datum_dok) <= date(@Datum)
GROUP BY s.Sifra_Art
ORDER BY s.Sifra_Art;
