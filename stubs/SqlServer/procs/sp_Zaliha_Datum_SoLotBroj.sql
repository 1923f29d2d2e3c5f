-- Stand-in for SQL Server: procedure sp_Zaliha_Datum_SoLotBroj, the stock by article and lot
-- (control number) on a date from the warehouse items (a-zalart_kontrbr, IzvMater.ZalihaDatumLot):
-- unit (@Sifra_OE or the list @KoiOE), article range, subgroup, lot; @Datum NULL is today's stock;
-- @KoiArt S all, P positive, N negative, E zero, R not zero.
SELECT m.Sifra_Art, a.ImeArt, a.EdMera, m.LotBr, MIN(m.RokRed) AS RokRed, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Kolic, SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Paketi ELSE m.Paketi END) AS Paketi
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID LEFT JOIN KatArt a ON a.Sifra_Art = m.Sifra_Art
WHERE (@Datum IS NULL OR d.Datum_dok < date(@Datum, '+1 day'))
  AND (@Sifra_OE IS NULL OR m.Sifra_Oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || m.Sifra_Oe || ',%')
  AND (@Sifra_Art_Od IS NULL OR m.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR m.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@LotBroj IS NULL OR m.LotBr = @LotBroj)
GROUP BY m.Sifra_Art, a.ImeArt, a.EdMera, m.LotBr
HAVING IFNULL(@KoiArt, 'S') = 'S' OR (@KoiArt = 'P' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) > 0) OR (@KoiArt = 'N' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) < 0)
    OR (@KoiArt = 'E' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) = 0) OR (@KoiArt = 'R' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) <> 0)
ORDER BY m.Sifra_Art, m.LotBr;
