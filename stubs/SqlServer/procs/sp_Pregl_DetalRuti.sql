-- Stand-in for SQL Server: procedure sp_Pregl_DetalRuti (a-detalruti, IzvMatic.DetalPosetaPoRuti): each
-- client of the salesmen's routes for days (RutiZaDatum) of @Sifra_Pat between
-- @DatumOd and @DatumDo, visited ('D') when the salesman made a document for the client that day, with
-- how many and their value (Toc200); @Poseteni 'D'/'N' only the visited or the missed ones, @DenOdNedelata
-- one weekday (1 Monday .. 7 Sunday). @Sifra_GrPat keeps the salesmen of that group (SGrPat),
-- @Podelba1 the clients of that first client division (Komint.Kdrugo1; @KFPod1 'D' all but them).
-- @RazlProdMest 'D' (the clients' points of sale apart) counts for a route's object only the
-- documents made for that object (Dokr.Sifra_Obj).
WITH R AS (
    SELECT r.Sifra_Pat, r.Datum, r.Rbr, r.Sifra_Kup,
           (SELECT COUNT(*) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)
                                   AND (IFNULL(@RazlProdMest, 'N') <> 'D' OR d.Sifra_Obj IS r.Sifra_Obj)) AS Br_Dok,
           (SELECT IFNULL(SUM(d.Toc200), 0) FROM Dokr d WHERE d.Sifra_Kup = r.Sifra_Kup AND d.Sifra_Pat = r.Sifra_Pat AND date(d.Datum_dok) = date(r.Datum)
                                   AND (IFNULL(@RazlProdMest, 'N') <> 'D' OR d.Sifra_Obj IS r.Sifra_Obj)) AS Iznos
    FROM RutiZaDatum r
    WHERE (@Sifra_Pat IS NULL OR r.Sifra_Pat = rtrim(@Sifra_Pat))
      AND (@Sifra_GrPat IS NULL OR r.Sifra_Pat IN (SELECT Sifra_Pat FROM SGrPat WHERE Sif_GrPat = rtrim(@Sifra_GrPat)))
      AND (@Podelba1 IS NULL OR IFNULL((SELECT k.Kdrugo1 = @Podelba1 FROM Komint k WHERE k.Sifra_Kup = r.Sifra_Kup), 0) <> (IFNULL(@KFPod1, '') = 'D'))
      AND (@DatumOd IS NULL OR date(r.Datum) >= date(@DatumOd))
      AND (@DatumDo IS NULL OR date(r.Datum) <= date(@DatumDo))
      AND (@DenOdNedelata IS NULL OR CAST(strftime('%w', r.Datum) AS INTEGER) = CAST(@DenOdNedelata AS INTEGER) % 7))
SELECT R.Sifra_Pat, p.ImePat, R.Datum, R.Rbr, R.Sifra_Kup, k.ImeKup, k.SMesto,
       CASE WHEN R.Br_Dok > 0 THEN 'D' ELSE 'N' END AS Poseten, R.Br_Dok, R.Iznos
FROM R
LEFT JOIN Patnici p ON p.Sifra_Pat = R.Sifra_Pat
LEFT JOIN Komint k ON k.Sifra_Kup = R.Sifra_Kup
WHERE (@Poseteni IS NULL OR @Poseteni NOT IN ('D', 'N') OR (R.Br_Dok > 0) = (@Poseteni = 'D'))
ORDER BY R.Sifra_Pat, R.Datum, R.Rbr;
