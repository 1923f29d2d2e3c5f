-- Stand-in for SQL Server: procedure sp_StasaniFakturi (IzvFin.StasaniFakt, a-stasani_fakt): the buyers'
-- financial state from the stored financial documents (ANFINDOK, Sifra_Za 1) dated in the period,
-- with the buyer range, buyer type, salesman and account: invoiced, paid, the balance and the part of
-- it that is due (invoices whose date plus term falls on or before the period's end, or today).
-- The buyer's divisions @KPod1..5 (Komint.Kdrugo1..5), regions @Koi_Regioni, towns @Koi_Gradovi,
-- kind @Sifra_Tip, level @Sifra_Nivo, active @Aktiven and may-be-supplied @MozeIsporaka (D or N);
-- @KomercKako T takes the buyer's present salesman for @Sifra_Pat instead of the document's.
WITH F AS (
    SELECT f.Sifra_Kup, f.Dolzi, f.Pobaruva,
           CASE WHEN f.Dolzi <> 0 AND date(f.Datum_Dok, '+' || IFNULL(f.Rok, 0) || ' days') <= date(COALESCE(@Datum_DokDo, 'now')) THEN f.Dolzi ELSE 0 END AS Dospeano
    FROM ANFINDOK f LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
    WHERE f.Sifra_Za = '1' AND f.Sifra_Kup IS NOT NULL
      AND (@Datum_DokOd IS NULL OR date(f.Datum_Dok) >= date(@Datum_DokOd)) AND (@Datum_DokDo IS NULL OR date(f.Datum_Dok) <= date(@Datum_DokDo))
      AND (@Sifra_KupOd IS NULL OR f.Sifra_Kup >= @Sifra_KupOd) AND (@Sifra_KupDo IS NULL OR f.Sifra_Kup <= @Sifra_KupDo)
      AND (@TipKup IS NULL OR m.TipKup = @TipKup)
      AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE f.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
      AND (@KPod1 IS NULL OR CAST(m.Kdrugo1 AS INT) = @KPod1) AND (@KPod2 IS NULL OR CAST(m.Kdrugo2 AS INT) = @KPod2)
      AND (@KPod3 IS NULL OR CAST(m.Kdrugo3 AS INT) = @KPod3) AND (@KPod4 IS NULL OR CAST(m.Kdrugo4 AS INT) = @KPod4)
      AND (@KPod5 IS NULL OR CAST(m.Kdrugo5 AS INT) = @KPod5)
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
      AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT)) AND (@Sifra_Nivo IS NULL OR m.Sifra_Nivo = @Sifra_Nivo)
      AND (@Aktiven IS NULL OR IFNULL(m.Aktiven, 'D') = @Aktiven) AND (@MozeIsporaka IS NULL OR IFNULL(m.MozeIsporaka, 'D') = @MozeIsporaka)
      AND (@Kto IS NULL OR f.Kto = @Kto)
)
SELECT F.Sifra_Kup, COALESCE(MIN(m.ImeKup), '') AS ImeKup, ROUND(SUM(F.Dolzi), 2) AS Dolzi, ROUND(SUM(F.Pobaruva), 2) AS Pobaruva,
       ROUND(SUM(F.Dolzi - F.Pobaruva), 2) AS Saldo, ROUND(MAX(SUM(F.Dospeano) - SUM(F.Pobaruva), 0), 2) AS Dospeano
FROM F LEFT JOIN Komint m ON m.Sifra_Kup = F.Sifra_Kup
GROUP BY F.Sifra_Kup
ORDER BY F.Sifra_Kup;
