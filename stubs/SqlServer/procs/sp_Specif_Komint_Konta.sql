-- Stand-in for SQL Server: procedure sp_Specif_Komint_Konta (PodgSpecPoKonta a-speckta: the
-- specification of clients per account): debit, credit and balance of each client on each account
-- (view KomintDok), buyers @SifraZa 1, suppliers 2, both 0; by journal and document date, client
-- range and unit.
SELECT Kto AS kto, Sifra_Kup AS sifra_kup, ImeKup AS imekup, SUM(Dolzi) AS dolzi, SUM(Pobaruva) AS pobaruva,
       SUM(Dolzi) - SUM(Pobaruva) AS saldo
FROM KomintDok
WHERE (COALESCE(@SifraZa, '0') = '0' OR Sifra_Za = CAST(@SifraZa AS TEXT))
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
GROUP BY Kto, Sifra_Kup, ImeKup
ORDER BY Kto, Sifra_Kup;
