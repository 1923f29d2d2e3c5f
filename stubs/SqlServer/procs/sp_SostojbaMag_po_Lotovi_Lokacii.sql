-- Stand-in for SQL Server: procedure sp_SostojbaMag_po_Lotovi_Lokacii, the current stock by article,
-- lot and location from the warehouse items (MagStavr, issues, VlIzl I, counted out), with the screen's filters
-- (a-mag_sost, IzvWHM.SostPoLot): unit, location, article, lot, expiry range, status, group,
-- subgroup; @KoiArt R not zero, P positive, N negative, 0 zero, NULL all.
SELECT m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.Sifra_KatStatus,
    SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Kolic, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Paketi ELSE m.Paketi END) AS Paketi
FROM MagStavr m LEFT JOIN KatArt k ON k.Sifra_Art = m.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
WHERE (@Sifra_Oe IS NULL OR m.Sifra_Oe = @Sifra_Oe)
  AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
  AND (@Sifra_Art IS NULL OR m.Sifra_Art = @Sifra_Art)
  AND (@LotBr IS NULL OR m.LotBr = @LotBr)
  AND (@RokRed_Od IS NULL OR m.RokRed >= @RokRed_Od) AND (@RokRed_Do IS NULL OR m.RokRed <= @RokRed_Do)
  AND (@Sifra_KatStatus IS NULL OR m.Sifra_KatStatus = @Sifra_KatStatus)
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
GROUP BY m.Sifra_Art, k.ImeArt, k.EdMera, m.LotBr, m.Lokacija, m.RokRed, m.Sifra_KatStatus
HAVING @KoiArt IS NULL OR (@KoiArt = 'R' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) <> 0) OR (@KoiArt = 'P' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) > 0)
    OR (@KoiArt = 'N' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) < 0) OR (@KoiArt = '0' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) = 0)
ORDER BY m.Sifra_Art, m.LotBr, m.Lokacija;
