-- Stand-in for SQL Server: procedure SP_VratiCena_MinMax @Sifra_Art, @Koi_Oe, @MinCenaNeto OUTPUT
-- (PrikZalSiteOe, the stock of all units that F7 on an item opens, with Konfig
-- f7_min_nab_c_koiorg naming the units, e.g. "1,91"): the lowest net price (document price less the
-- discount) at which the article came into those units (Stavr, in), 0 when it never did.
SELECT COALESCE(MIN(ROUND(s.DokCena * (1 - COALESCE(s.Uces, 0) / 100.0), 4)), 0) AS MinCenaNeto
FROM Stavr s
WHERE s.Sifra_Art = @Sifra_Art AND s.VlIzl = 'V'
  AND ',' || REPLACE(@Koi_Oe, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%';
