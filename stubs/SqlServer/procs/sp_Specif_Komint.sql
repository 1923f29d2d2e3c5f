-- Stand-in for SQL Server: procedure sp_Specif_Komint (IzvFin.SpecifKomint: the specification of
-- buyers a-specifkup, @Sifra_Za 1, and of suppliers a-specifdob, 2): per client the debit,
-- credit and balance of its documents (view KomintDok) by document and posting date, client code
-- and name range, unit, accounts (@KoiKta, separated by commas) and balance range; the client's
-- towns @Koi_Gradovi, regions @Koi_Regioni, type @Tipkup, kind @Sifra_Tip and divisions @Pod1..7
-- (Komint.Kdrugo1..7, each left out instead with its @KFPod D), as sp_Specif_Komint_Sum does.
SELECT * FROM (
    SELECT k.Sifra_Kup AS sifra_kup, MAX(k.ImeKup) AS imekup, SUM(k.Dolzi) AS dolzi, SUM(k.Pobaruva) AS pobaruva,
           SUM(k.Dolzi) - SUM(k.Pobaruva) AS saldo, SUM(k.Dolzi - k.Plateno_Dolzi) - SUM(k.Pobaruva - k.Plateno_Pobar) AS otvoreno,
           COUNT(*) AS brdok
    FROM KomintDok k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
    WHERE (@Sifra_Za IS NULL OR k.Sifra_Za = CAST(@Sifra_Za AS TEXT))
      AND (@Datum_Dok_Od IS NULL OR k.Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR k.Datum_Dok <= @Datum_Dok_Do)
      AND (@Datum_Nal_Od IS NULL OR k.Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR k.Datum_Nal <= @Datum_Nal_Do)
      AND (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Ime_Kup_Od IS NULL OR k.ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR k.ImeKup <= @Ime_Kup_Do)
      AND (@Sifra_OE IS NULL OR k.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@KoiKta IS NULL OR k.Izvor = 'M' OR ',' || replace(@KoiKta, ' ', '') || ',' LIKE '%,' || k.Kto || ',%')
      AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = @Sifra_Pat)
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
      AND (@Tipkup IS NULL OR m.TipKup = @Tipkup) AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
      AND (@Pod1 IS NULL OR COALESCE(CAST(m.Kdrugo1 AS INT) = @Pod1, 0) = (COALESCE(@KFPod1, '') <> 'D'))
      AND (@Pod2 IS NULL OR COALESCE(CAST(m.Kdrugo2 AS INT) = @Pod2, 0) = (COALESCE(@KFPod2, '') <> 'D'))
      AND (@Pod3 IS NULL OR COALESCE(CAST(m.Kdrugo3 AS INT) = @Pod3, 0) = (COALESCE(@KFPod3, '') <> 'D'))
      AND (@Pod4 IS NULL OR COALESCE(CAST(m.Kdrugo4 AS INT) = @Pod4, 0) = (COALESCE(@KFPod4, '') <> 'D'))
      AND (@Pod5 IS NULL OR COALESCE(CAST(m.Kdrugo5 AS INT) = @Pod5, 0) = (COALESCE(@KFPod5, '') <> 'D'))
      AND (@Pod6 IS NULL OR COALESCE(CAST(m.Kdrugo6 AS INT) = @Pod6, 0) = (COALESCE(@KFPod6, '') <> 'D'))
      AND (@Pod7 IS NULL OR COALESCE(CAST(m.Kdrugo7 AS INT) = @Pod7, 0) = (COALESCE(@KFPod7, '') <> 'D'))
    GROUP BY k.Sifra_Kup)
WHERE (@Saldo_Od IS NULL OR saldo >= @Saldo_Od) AND (@Saldo_Do IS NULL OR saldo <= @Saldo_Do)
ORDER BY sifra_kup;
