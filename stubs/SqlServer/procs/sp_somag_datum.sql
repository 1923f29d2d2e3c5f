-- Stand-in for SQL Server: procedure sp_somag_datum, the warehouse stock of a unit on a date
-- (a-popis-whm, ObrPopisWHM): per article, lot, location, package, status, use-by date and SSCC the
-- balance (Sostojba) of the warehouse items (MagStavr, issues, VlIzl I, counted out) of the unit's documents
-- up to @Datum, filtered by article range, subgroup, group and location; @Koi_Artikli 'P' keeps
-- the positive balances, 'N' the negative ones, 'R' the ones not zero, '0' the zero ones (a-mag_sost
-- "Na datum", IzvWHM.SostPoLot, sends these too).
SELECT m.Sifra_Art, m.LotBr, m.Lokacija, m.Sifra_KatPak, m.Sifra_KatStatus, m.RokRed, m.SSCC_Oznaka,
       SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) AS Sostojba, 0 AS ImaKomerc
FROM MagStavr m JOIN Dokr d ON d.DokrID = m.DokrID
JOIN KatArt a ON a.Sifra_Art = m.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE d.Sifra_oe = @Sifra_oe AND d.Datum_dok <= @Datum
  AND (@Sifra_Od IS NULL OR m.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR m.Sifra_Art <= @Sifra_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Lokacija IS NULL OR m.Lokacija = @Lokacija)
GROUP BY m.Sifra_Art, m.LotBr, m.Lokacija, m.Sifra_KatPak, m.Sifra_KatStatus, m.RokRed, m.SSCC_Oznaka
HAVING (@Koi_Artikli IS NULL OR (@Koi_Artikli = 'P' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) > 0) OR (@Koi_Artikli = 'N' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) < 0)
    OR (@Koi_Artikli = 'R' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) <> 0) OR (@Koi_Artikli = '0' AND SUM(CASE WHEN m.VlIzl = 'I' THEN -m.Kolic ELSE m.Kolic END) = 0))
ORDER BY m.Sifra_Art, m.LotBr, m.Lokacija;
