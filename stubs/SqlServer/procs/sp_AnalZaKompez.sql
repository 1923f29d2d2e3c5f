-- Stand-in for SQL Server: procedure sp_AnalZaKompez (PodgZaKompenz a-anal_komp: the analysis for
-- compensations): each client's open debt as buyer (documents up to @Datum_DoKup) and as supplier
-- (up to @Datum_DoDob), view KomintDok, with what a compensation may close (the smaller); with
-- @SoSaldoKupDob D only clients open on both sides. By unit and client range; the buyer's side only
-- of the documents dated @Dat_Dok_Kup_Od to @Dat_Dok_Kup_Do.
SELECT Sifra_Kup AS sifra_kup, ImeKup AS imekup, SUM(Kup) AS saldo_kup, SUM(Dob) AS saldo_dob,
       MIN(SUM(Kup), SUM(Dob)) AS za_kompenzacija
FROM (SELECT Sifra_Kup, ImeKup,
             CASE WHEN Sifra_Za = '1' AND (@Datum_DoKup IS NULL OR Datum_Dok <= @Datum_DoKup)
                  AND (@Dat_Dok_Kup_Od IS NULL OR Datum_Dok >= date(@Dat_Dok_Kup_Od))
                  AND (@Dat_Dok_Kup_Do IS NULL OR Datum_Dok < date(@Dat_Dok_Kup_Do, '+1 day')) THEN Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) ELSE 0 END AS Kup,
             CASE WHEN Sifra_Za = '2' AND (@Datum_DoDob IS NULL OR Datum_Dok <= @Datum_DoDob) THEN Pobaruva - Plateno_Pobar - (Dolzi - Plateno_Dolzi) ELSE 0 END AS Dob
      FROM KomintDok
      WHERE (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
        AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do))
GROUP BY Sifra_Kup, ImeKup
HAVING (SUM(Kup) <> 0 OR SUM(Dob) <> 0) AND (COALESCE(@SoSaldoKupDob, 'N') <> 'D' OR (SUM(Kup) > 0 AND SUM(Dob) > 0))
ORDER BY Sifra_Kup;
