-- Stand-in for SQL Server: procedure sp_Specif_Komint_Sum (IzvFin.SpecKomint2, a-specifkup and
-- a-specifdob "Prikaz so pocetno saldo", the subreport beside sp_Specif_Komint): per client of the
-- side @Sifra_Za the debit and credit of its documents (view KomintDok) before the period (the
-- opening balance: before @Datum_Dok_Od and @Datum_Nal_Od), within it (up to @Datum_Dok_Do and
-- @Datum_Nal_Do) and the balance at its end; by client code and name range, unit (@Sifra_OE or the
-- units of group @Koi_OE, SGrOrg), accounts (@KoiKta, separated by commas), sales person, division
-- and the range of the final balance.
SELECT * FROM (
    SELECT k.Sifra_Kup AS sifra_kup, MAX(k.ImeKup) AS imekup,
           SUM(CASE WHEN (@Datum_Dok_Od IS NOT NULL AND k.Datum_Dok < @Datum_Dok_Od) OR (@Datum_Nal_Od IS NOT NULL AND k.Datum_Nal < @Datum_Nal_Od) THEN k.Dolzi ELSE 0 END) AS poc_dolzi,
           SUM(CASE WHEN (@Datum_Dok_Od IS NOT NULL AND k.Datum_Dok < @Datum_Dok_Od) OR (@Datum_Nal_Od IS NOT NULL AND k.Datum_Nal < @Datum_Nal_Od) THEN k.Pobaruva ELSE 0 END) AS poc_pobaruva,
           SUM(CASE WHEN (@Datum_Dok_Od IS NOT NULL AND k.Datum_Dok < @Datum_Dok_Od) OR (@Datum_Nal_Od IS NOT NULL AND k.Datum_Nal < @Datum_Nal_Od) THEN 0 ELSE k.Dolzi END) AS dolzi,
           SUM(CASE WHEN (@Datum_Dok_Od IS NOT NULL AND k.Datum_Dok < @Datum_Dok_Od) OR (@Datum_Nal_Od IS NOT NULL AND k.Datum_Nal < @Datum_Nal_Od) THEN 0 ELSE k.Pobaruva END) AS pobaruva,
           SUM(k.Dolzi) - SUM(k.Pobaruva) AS saldo
    FROM KomintDok k
    WHERE (@Sifra_Za IS NULL OR k.Sifra_Za = CAST(@Sifra_Za AS TEXT))
      AND (@Datum_Dok_Do IS NULL OR k.Datum_Dok <= @Datum_Dok_Do) AND (@Datum_Nal_Do IS NULL OR k.Datum_Nal <= @Datum_Nal_Do)
      AND (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Ime_Kup_Od IS NULL OR k.ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR k.ImeKup <= @Ime_Kup_Do)
      AND (@Sifra_OE IS NULL OR k.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@Koi_OE IS NULL OR k.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Koi_OE))
      AND (@KoiKta IS NULL OR k.Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || k.Kto || ',%')
      AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = CAST(@Sifra_Pat AS TEXT))
      AND (@Sifra_Div IS NULL OR k.Sifra_Div = CAST(@Sifra_Div AS TEXT))
    GROUP BY k.Sifra_Kup)
WHERE (@Saldo_Od IS NULL OR saldo >= @Saldo_Od) AND (@Saldo_Do IS NULL OR saldo <= @Saldo_Do)
ORDER BY sifra_kup;
