-- Stand-in for SQL Server: procedure sp_PrometTarRazlSum, the price differences by tax rate in the
-- turnover by tax rate (a-promtar, IzvMater.PromTar), its subreport; as sp_PrometTarRazl: the PTar, POsn,
-- PocVred and KrVred columns: the retail price differences (RazlProd) of the unit (@Sifra_OE, or the list
-- @KoiOE) between @Datum_Od and @Datum_Do, in the article range, summed per tax rate: the stock's
-- value at the old prices (PocVred) and at the new ones (KrVred), the increases (Vr_Vlez) and
-- decreases (Vr_Izlez), with tax when @SoDanok is 'D'. Named only: @KFSifra_Nal (the screen's "all but
-- the journal type", but this sub-report is sent no journal type to leave out).
SELECT PTar, POsn, ROUND(SUM(Kolic * StaraCena * Koef), 2) AS PocVred, ROUND(SUM(Kolic * NovaCena * Koef), 2) AS KrVred,
       ROUND(SUM(CASE WHEN VlIzl = 'V' THEN Iznos_Razl * Koef ELSE 0 END), 2) AS Vr_Vlez,
       ROUND(SUM(CASE WHEN VlIzl = 'I' THEN Iznos_Razl * Koef ELSE 0 END), 2) AS Vr_Izlez
FROM (SELECT PTar, IFNULL(POsn, 0) AS POsn, VlIzl, IFNULL(Kolic, 0) AS Kolic, IFNULL(StaraCena, 0) AS StaraCena,
             IFNULL(NovaCena, 0) AS NovaCena, IFNULL(Iznos_Razl, 0) AS Iznos_Razl,
             CASE WHEN IFNULL(@SoDanok, 'D') = 'D' AND IFNULL(DanVredn, 'N') <> 'D' THEN 1 + IFNULL(POsn, 0) / 100.0
                  WHEN @SoDanok = 'N' AND DanVredn = 'D' THEN 1 / (1 + IFNULL(POsn, 0) / 100.0) ELSE 1 END AS Koef
      FROM RazlProd
      WHERE (@Sifra_OE IS NULL OR Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || Sifra_oe || ',%')
        AND (@Datum_Od IS NULL OR Datum_Dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR Datum_Dok < date(@Datum_Do, '+1 day'))
        AND (@Sifra_Art_Od IS NULL OR Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR Sifra_Art <= @Sifra_Art_Do))
GROUP BY POsn, PTar
ORDER BY POsn DESC;
