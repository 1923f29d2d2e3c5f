-- Stand-in for SQL Server: procedure sp_KartArt_Meso (a-kartart_altkol): the card of article
-- @Sifra_Art in pieces (Alt_Kolic) and weight (Kolic): its items in unit @Sifra_Oe or, without it,
-- in the units of group @Koi_OE (SGrOrg) in the period, of document type @Sifra_Dok and supplier
-- @Dobavuvac (NULL: any), in and out, with the running balance from the opening one; the output
-- parameters give the pieces and weight taken in and given out before the period. The price and
-- value are with the item's tax when @SoDDV is 'D'.
SELECT x.*,
    o.VlBr - o.IzlBr + SUM(x.VlBr - x.IzlBr) OVER (ORDER BY x.Datum_Dok, x.DokID) AS SaldoBr,
    o.VlKgr - o.IzlKgr + SUM(x.VlKgr - x.IzlKgr) OVER (ORDER BY x.Datum_Dok, x.DokID) AS SaldoKgr
FROM (SELECT s.DokID, d.Sifra_oe, d.Sifra_dok, d.Broj_dok, date(d.Datum_dok) AS Datum_Dok, d.Sifra_Kup, k.ImeKup, s.Sifra_Art, a.ImeArt,
        CASE d.VlIzl WHEN 'V' THEN s.Alt_Kolic ELSE 0 END AS VlBr, CASE d.VlIzl WHEN 'V' THEN s.Kolic ELSE 0 END AS VlKgr,
        CASE d.VlIzl WHEN 'I' THEN s.Alt_Kolic ELSE 0 END AS IzlBr, CASE d.VlIzl WHEN 'I' THEN s.Kolic ELSE 0 END AS IzlKgr,
        ROUND(s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END, 4) AS Cena,
        ROUND(s.Kolic * s.Cena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END, 2) AS Iznos
    FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
    WHERE s.Sifra_Art = @Sifra_Art AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND (@Koi_OE IS NULL
        OR d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))))
      AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok) AND (@Dobavuvac IS NULL OR d.Sifra_Kup = @Dobavuvac)
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))) x,
    (SELECT COALESCE(SUM(CASE d.VlIzl WHEN 'V' THEN s.Alt_Kolic END), 0) AS VlBr, COALESCE(SUM(CASE d.VlIzl WHEN 'V' THEN s.Kolic END), 0) AS VlKgr,
            COALESCE(SUM(CASE d.VlIzl WHEN 'I' THEN s.Alt_Kolic END), 0) AS IzlBr, COALESCE(SUM(CASE d.VlIzl WHEN 'I' THEN s.Kolic END), 0) AS IzlKgr
     FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
     WHERE s.Sifra_Art = @Sifra_Art AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND (@Koi_OE IS NULL
         OR d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))))
       AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok) AND (@Dobavuvac IS NULL OR d.Sifra_Kup = @Dobavuvac)
       AND @Datum_Od IS NOT NULL AND date(d.Datum_dok) < date(@Datum_Od)) o
ORDER BY x.Datum_Dok, x.DokID;
SELECT COALESCE(SUM(CASE d.VlIzl WHEN 'V' THEN s.Alt_Kolic END), 0) AS PrethVlBr, COALESCE(SUM(CASE d.VlIzl WHEN 'I' THEN s.Alt_Kolic END), 0) AS PrethIzlBr,
    COALESCE(SUM(CASE d.VlIzl WHEN 'V' THEN s.Kolic END), 0) AS PrethVlKgr, COALESCE(SUM(CASE d.VlIzl WHEN 'I' THEN s.Kolic END), 0) AS PrethIzlKgr
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.Sifra_Art = @Sifra_Art AND (d.Sifra_oe = @Sifra_Oe OR (@Sifra_Oe IS NULL AND (@Koi_OE IS NULL
    OR d.Sifra_oe IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))))
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok) AND (@Dobavuvac IS NULL OR d.Sifra_Kup = @Dobavuvac)
  AND @Datum_Od IS NOT NULL AND date(d.Datum_dok) < date(@Datum_Od);
