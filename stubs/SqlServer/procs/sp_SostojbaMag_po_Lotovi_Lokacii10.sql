-- Stand-in for SQL Server: procedure sp_SostojbaMag_po_Lotovi_Lokacii10 (a-mag_sost with "Nov sistem"
-- or the expiry-date report ticked, and a row of a-wms-kritzal opened; IzvWHM.SostPoLot): the stock
-- of the warehouse items (MagStavr, an issue's Kolic taken off by VlIzl) by article, lot, location, status and use-by date,
-- with the article's group, subgroup, supplier (KatArt.kto) and division. Filters: unit, location,
-- article, lot, use-by range, status, group, subgroup, supplier @Kto, division @Sifra_Div; @KoiArt R
-- not zero, P positive, N negative, 0 zero, NULL all; @Zbirno 'N' keeps each SSCC on its own row
-- ('D' sums them); @RazlMax keeps the rows whose use-by date is at most that many days away
-- (DenaDoRok, days from today; RokRed is yymmdd, as the program writes it). @SoProsProd is named
-- only: both callers send D always.
SELECT m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.Sifra_KatStatus, s.ImeKatStatus,
       CASE WHEN @Zbirno = 'N' THEN m.SSCC_Oznaka ELSE NULL END AS SSCC_Oznaka,
       p.Sifra_Gr, k.Sifra_Podg, k.kto AS Kto, k.sifra_div AS Sifra_Div,
       CAST(julianday('20' || substr(m.RokRed, 1, 2) || '-' || substr(m.RokRed, 3, 2) || '-' || substr(m.RokRed, 5, 2)) - julianday(date('now')) AS INTEGER) AS DenaDoRok,
       SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Kolic, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Paketi ELSE m.Paketi END) AS Paketi
FROM MagStavr m LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN KatStatus s ON s.Sifra_KatStatus = m.Sifra_KatStatus
WHERE (@Sifra_Oe IS NULL OR m.Sifra_Oe = @Sifra_Oe)
  AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
  AND (@Sifra_Art IS NULL OR m.Sifra_Art = @Sifra_Art)
  AND (@LotBr IS NULL OR m.LotBr = @LotBr)
  AND (@SSCC_Oznaka IS NULL OR m.SSCC_Oznaka = @SSCC_Oznaka)
  AND (@RokRed_Od IS NULL OR m.RokRed >= @RokRed_Od) AND (@RokRed_Do IS NULL OR m.RokRed <= @RokRed_Do)
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus)
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Kto IS NULL OR k.kto = @Kto)
  AND (@Sifra_Div IS NULL OR k.sifra_div = @Sifra_Div)
  AND (@RazlMax IS NULL OR julianday('20' || substr(m.RokRed, 1, 2) || '-' || substr(m.RokRed, 3, 2) || '-' || substr(m.RokRed, 5, 2)) - julianday(date('now')) <= CAST(@RazlMax AS REAL))
GROUP BY m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.Sifra_KatStatus, s.ImeKatStatus,
         CASE WHEN @Zbirno = 'N' THEN m.SSCC_Oznaka ELSE NULL END, p.Sifra_Gr, k.Sifra_Podg, k.kto, k.sifra_div
HAVING @KoiArt IS NULL OR (@KoiArt = 'R' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) <> 0) OR (@KoiArt = 'P' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) > 0)
    OR (@KoiArt = 'N' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) < 0) OR (@KoiArt = '0' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) = 0)
ORDER BY m.Sifra_Art, m.LotBr, m.Lokacija;
