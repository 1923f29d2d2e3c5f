-- Stand-in for SQL Server: procedure sp_Specif_Komint_Divizii (IzvFin.SpecKomint: a-specifkup and
-- a-specifdob with a division typed, Konfig divizspec D or T): per client and division the debit,
-- credit and balance of its documents (view KomintDok) under sp_Specif_Komint's filters (side,
-- document and posting date, client code and name range, unit, accounts @KoiKta, sales person,
-- balance range) and of the division asked.
SELECT * FROM (
    SELECT k.Sifra_Kup AS sifra_kup, MAX(k.ImeKup) AS imekup, k.Sifra_Div AS sifra_div, MAX(COALESCE(v.ImeDiv, '')) AS imediv, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva,
           SUM(Dolzi) - SUM(Pobaruva) AS saldo, SUM(Dolzi - Plateno_Dolzi) - SUM(Pobaruva - Plateno_Pobar) AS otvoreno,
           COUNT(*) AS brdok
    FROM KomintDok k LEFT JOIN Divizii v ON CAST(v.Sifra_Div AS TEXT) = k.Sifra_Div
    WHERE (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
      AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
      AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
      AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Ime_Kup_Od IS NULL OR ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR ImeKup <= @Ime_Kup_Do)
      AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || Kto || ',%')
      AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
      AND (@Sifra_Div IS NULL OR k.Sifra_Div = CAST(@Sifra_Div AS TEXT))
    GROUP BY k.Sifra_Kup, k.Sifra_Div)
WHERE (@Saldo_Od IS NULL OR saldo >= @Saldo_Od) AND (@Saldo_Do IS NULL OR saldo <= @Saldo_Do)
ORDER BY sifra_kup, sifra_div;
