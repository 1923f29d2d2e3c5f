-- Stand-in for SQL Server: procedure sp_KarticaNaKosignacija (a-kart_kons, IzvMater.KartKons): the card of
-- an article in a buyer's consignment store (document types with TipDok 'S'): each document in the
-- period with what went in (Vlez) and came back (Izlez) and their value; the quantities and values
-- before the period in @PrethVlKol, @PrethIzlKol, @PrethVlVred, @PrethIzlVred; prices and values with
-- the item's tax when @SoDanok is 'D'.
SELECT d.Datum_dok AS Datum_Dok, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, td.ImeDok,
       s.Sifra_Art, a.ImeArt,
       CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Vlez, CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Izlez,
       ROUND(s.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END, 4) AS Cena,
       CASE WHEN d.VlIzl = 'I' THEN s.Kolic * s.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END AS VlVred, CASE WHEN d.VlIzl = 'V' THEN s.Kolic * s.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END AS IzlVred,
       p.PrethVlKol, p.PrethIzlKol, p.PrethVlVred, p.PrethIzlVred
FROM Stavr s
JOIN Dokr d ON d.DokrID = s.DokrID
JOIN TipDok td ON td.Sifra_dok = d.Sifra_dok AND td.TipDok = 'S'
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
JOIN (SELECT IFNULL(SUM(CASE WHEN d2.VlIzl = 'I' THEN s2.Kolic END), 0) AS PrethVlKol,
             IFNULL(SUM(CASE WHEN d2.VlIzl = 'V' THEN s2.Kolic END), 0) AS PrethIzlKol,
             IFNULL(SUM(CASE WHEN d2.VlIzl = 'I' THEN s2.Kolic * s2.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s2.POsn, 0) / 100.0 ELSE 1 END END), 0) AS PrethVlVred,
             IFNULL(SUM(CASE WHEN d2.VlIzl = 'V' THEN s2.Kolic * s2.DokCena * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(s2.POsn, 0) / 100.0 ELSE 1 END END), 0) AS PrethIzlVred
      FROM Stavr s2 JOIN Dokr d2 ON d2.DokrID = s2.DokrID JOIN TipDok t2 ON t2.Sifra_dok = d2.Sifra_dok AND t2.TipDok = 'S'
      WHERE s2.Sifra_Art = @Sifra_Art AND (@Sifra_Kup IS NULL OR d2.Sifra_Kup = @Sifra_Kup)
        AND @Datum_Od IS NOT NULL AND date(d2.Datum_dok) < date(@Datum_Od)) p
WHERE s.Sifra_Art = @Sifra_Art AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
ORDER BY d.Datum_dok, d.Sifra_dok, d.Broj_dok;
