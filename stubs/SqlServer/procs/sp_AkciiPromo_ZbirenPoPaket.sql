-- Stand-in for SQL Server: procedure sp_AkciiPromo_ZbirenPoPaket (a-preglprod_akcii,
-- IzvMater.ZbPreglAkciiPoArt by package): the promotion sales per package (Stavr.Sifra_Art_Paket):
-- how many packages were sold (each document's Kolku_Akcii once) and the value of their lines without
-- tax after the discount; per salesman when @PoPatnici is 'D'; the same filters as ZbirenPoArt.
WITH L AS (
    SELECT d.DokrID, d.Sifra_Pat, s.Sifra_Art_Paket, MAX(IFNULL(s.Kolku_Akcii, 0)) AS Paketi,
           SUM(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0)) AS Iznos
    FROM Stavr s
    JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE IFNULL(s.Sifra_Art_Paket, '') <> '' AND d.VlIzl = 'I'
      AND (@Sifra_Art_Osnoven IS NULL OR s.Sifra_Art = @Sifra_Art_Osnoven)
      AND (@Sifra_Art_Paket IS NULL OR s.Sifra_Art_Paket = @Sifra_Art_Paket)
      AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
      AND (@KoiOE IS NULL OR d.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od))
      AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
    GROUP BY d.DokrID, s.Sifra_Art_Paket)
SELECT L.Sifra_Art_Paket, a.ImeArt AS ImePaket,
       CASE WHEN @PoPatnici = 'D' THEN L.Sifra_Pat END AS Sifra_Pat,
       CASE WHEN @PoPatnici = 'D' THEN p.ImePat END AS ImePat,
       SUM(L.Paketi) AS Br_Paketi, ROUND(SUM(L.Iznos), 2) AS Iznos
FROM L
LEFT JOIN KatArt a ON a.Sifra_Art = L.Sifra_Art_Paket
LEFT JOIN Patnici p ON p.Sifra_Pat = L.Sifra_Pat
GROUP BY L.Sifra_Art_Paket, CASE WHEN @PoPatnici = 'D' THEN L.Sifra_Pat END
ORDER BY L.Sifra_Art_Paket, 3;
