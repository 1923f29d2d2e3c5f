-- Stand-in for SQL Server: procedure sp_Specif_Komint (IzvFin.SpecifKomint: the specification of
-- buyers a-specifkup, @Sifra_Za 1, and of suppliers a-specifdob, 2): per client the debit,
-- credit and balance of its documents (view KomintDok) by document and posting date, client code
-- and name range, unit, accounts (@KoiKta, separated by commas) and balance range.
SELECT * FROM (
    SELECT Sifra_Kup AS sifra_kup, MAX(ImeKup) AS imekup, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva,
           SUM(Dolzi) - SUM(Pobaruva) AS saldo, SUM(Dolzi - Plateno_Dolzi) - SUM(Pobaruva - Plateno_Pobar) AS otvoreno,
           COUNT(*) AS brdok
    FROM KomintDok
    WHERE (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
      AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
      AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
      AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Ime_Kup_Od IS NULL OR ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR ImeKup <= @Ime_Kup_Do)
      AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
      AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(@KoiKta, ' ', '') || ',' LIKE '%,' || Kto || ',%')
      AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
    GROUP BY Sifra_Kup)
WHERE (@Saldo_Od IS NULL OR saldo >= @Saldo_Od) AND (@Saldo_Do IS NULL OR saldo <= @Saldo_Do)
ORDER BY sifra_kup;
