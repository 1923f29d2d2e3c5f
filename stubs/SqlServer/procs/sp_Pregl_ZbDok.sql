-- Stand-in for SQL Server: procedure sp_Pregl_ZbDok (a-pregl-zbdok, a-pregl-obicdokr: IzvMater.PregZbDokr).
-- Without @OdDokr_ZbDokr the stored collective invoices (DokrZb) with their delivery notes; with
-- @OdDokr_ZbDokr 'D' the delivery documents themselves (Dokr) and the collective invoice each went
-- into. Filters: unit, period, number range, types (@Sifra_Dok, a comma list), carrier (@Markiran
-- 'D' only with one, 'N' only without), city, sales rep, buyer.
SELECT z.Sifra_OE AS Sifra_oe, z.Sifra_Dok, z.Broj_Dok, z.Datum_Dok, z.Sifra_Kup, k.ImeKup, k.Adresa,
       IFNULL(g.ImeGrad, k.SMesto) AS ImeGrad, z.Sifra_Pat, z.Sifra_Prev, p.ImePrev, z.Toc200, z.Danok1, z.Danok2,
       s.Rbr, d.Sifra_oe || '/' || d.Sifra_dok || '/' || d.Broj_dok AS Dokument, d.Datum_dok AS Datum_Ispr, d.Toc200 AS Iznos_Ispr
FROM DokrZb z
LEFT JOIN DokrZbSta s ON s.Sifra_OE = z.Sifra_OE AND s.Sifra_Dok = z.Sifra_Dok AND s.Broj_Dok = z.Broj_Dok
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint k ON k.Sifra_Kup = z.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
LEFT JOIN Prevoznik p ON p.Sifra_Prev = z.Sifra_Prev
WHERE IFNULL(@OdDokr_ZbDokr, 'N') <> 'D'
  AND (@Sifra_OE IS NULL OR z.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(z.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(z.Datum_Dok) <= date(@Datum_Do))
  AND (@Broj_Dok_Od IS NULL OR z.Broj_Dok >= CAST(@Broj_Dok_Od AS INTEGER)) AND (@Broj_Dok_Do IS NULL OR z.Broj_Dok <= CAST(@Broj_Dok_Do AS INTEGER))
  AND (@Sifra_Dok IS NULL OR instr(',' || replace(@Sifra_Dok, ' ', '') || ',', ',' || z.Sifra_Dok || ',') > 0)
  AND (IFNULL(@Markiran, '') NOT IN ('D', 'N') OR (@Markiran = 'D' AND IFNULL(z.Sifra_Prev, '') <> '') OR (@Markiran = 'N' AND IFNULL(z.Sifra_Prev, '') = ''))
  AND (@Sifra_Prev IS NULL OR z.Sifra_Prev = @Sifra_Prev)
  AND (@Sifra_Grad IS NULL OR k.Sifra_Grad = @Sifra_Grad) AND (@Sifra_Pat IS NULL OR z.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Kup IS NULL OR z.Sifra_Kup = @Sifra_Kup)
UNION ALL
SELECT d.Sifra_oe, d.Sifra_dok, d.Broj_dok, d.Datum_dok, d.Sifra_Kup, k.ImeKup, k.Adresa,
       IFNULL(g.ImeGrad, k.SMesto), d.Sifra_Pat, d.Sifra_Prev, p.ImePrev, d.Toc200, d.Danok1, d.Danok2,
       NULL, IFNULL(z.Sifra_OE || '/' || z.Sifra_Dok || '/' || z.Broj_Dok, ''), z.Datum_Dok, z.Toc200
FROM Dokr d
LEFT JOIN DokrZbSta s ON s.DokrID = d.DokrID
LEFT JOIN DokrZb z ON z.Sifra_OE = s.Sifra_OE AND z.Sifra_Dok = s.Sifra_Dok AND z.Broj_Dok = s.Broj_Dok
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
LEFT JOIN Grad g ON g.Sifra_Grad = k.Sifra_Grad
LEFT JOIN Prevoznik p ON p.Sifra_Prev = d.Sifra_Prev
WHERE @OdDokr_ZbDokr = 'D'
  AND (@Sifra_OE IS NULL OR d.Sifra_oe = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= CAST(@Broj_Dok_Od AS INTEGER)) AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= CAST(@Broj_Dok_Do AS INTEGER))
  AND (@Sifra_Dok IS NULL OR instr(',' || replace(@Sifra_Dok, ' ', '') || ',', ',' || d.Sifra_dok || ',') > 0)
  AND (IFNULL(@Markiran, '') NOT IN ('D', 'N') OR (@Markiran = 'D' AND IFNULL(d.Sifra_Prev, '') <> '') OR (@Markiran = 'N' AND IFNULL(d.Sifra_Prev, '') = ''))
  AND (@Sifra_Prev IS NULL OR d.Sifra_Prev = @Sifra_Prev)
  AND (@Sifra_Grad IS NULL OR k.Sifra_Grad = @Sifra_Grad) AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY 1, 2, 3, 15;
