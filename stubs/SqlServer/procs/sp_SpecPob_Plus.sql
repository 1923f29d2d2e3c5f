-- Stand-in for SQL Server: procedure sp_SpecPob_Plus (IzvFin.SpecNenplPob: a-nepl_fakt with Konfig
-- FirmaRPT LJM, which puts it in place of sp_SpecPob, of ff_specpob_konsol and of
-- sp_SpecPob_DveBazi; the report and the screen's layout stay sp_SpecPob's): the unpaid documents
-- by age as sp_SpecPob gives them: each client's open amount of documents up to @Datum_Dok_Do (view
-- KomintDok), buyers @Sifra_Za 1 or suppliers 2, split into not yet due, due up to @MaxSkala days
-- and due longer, as of @Datum_Presm (what is owed to a supplier counts positive); by client range,
-- unit and accounts.
SELECT Sifra_Kup AS sifra_kup, ImeKup AS imekup,
       SUM(Otv) AS saldo,
       SUM(CASE WHEN Den <= 0 THEN Otv ELSE 0 END) AS nedospeano,
       SUM(CASE WHEN Den > 0 AND Den <= @MaxSkala THEN Otv ELSE 0 END) AS do_skala,
       SUM(CASE WHEN Den > @MaxSkala THEN Otv ELSE 0 END) AS nad_skala
FROM (SELECT Sifra_Kup, ImeKup, (Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar)) * CASE WHEN Sifra_Za = '2' THEN -1 ELSE 1 END AS Otv,
             CAST(julianday(date(@Datum_Presm)) - julianday(Datum_Dosp) AS INTEGER) AS Den
      FROM KomintDok
      WHERE Sifra_Za = CAST(@Sifra_Za AS TEXT) AND Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
        AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
        AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
        AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
        AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || Kto || ',%'))
GROUP BY Sifra_Kup, ImeKup
ORDER BY Sifra_Kup;
