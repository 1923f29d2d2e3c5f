-- Stand-in for SQL Server: procedure ff_specpob_konsol (IzvFin.SpecNenplPob, a-nepl_fakt
-- "Konsolidirano" on the screen, a box shown with Konfig DaliAvic D): the unpaid documents by age
-- as sp_SpecPob gives them, consolidated over both sides of each client: what it still owes as a
-- buyer (Sifra_Za 1) and what is still owed to it as a supplier (2) of the documents up to
-- @Datum_Dok_Do (view KomintDok), and the net balance as seen from the side @Sifra_Za (1 buyers:
-- owed less owing; 2 suppliers: the other way), split into not yet due, due up to @MaxSkala days
-- and due longer as of @Datum_Presm; the clients of side @Sifra_Za that have open documents there,
-- by client range, unit and accounts.
SELECT Sifra_Kup AS sifra_kup, MAX(ImeKup) AS imekup,
       SUM(CASE WHEN Sifra_Za = '1' THEN Otv ELSE 0 END) AS kupuvac,
       SUM(CASE WHEN Sifra_Za = '2' THEN -Otv ELSE 0 END) AS dobavuvac,
       SUM(Otv) * Znak AS saldo,
       SUM(CASE WHEN Den <= 0 THEN Otv ELSE 0 END) * Znak AS nedospeano,
       SUM(CASE WHEN Den > 0 AND Den <= @MaxSkala THEN Otv ELSE 0 END) * Znak AS do_skala,
       SUM(CASE WHEN Den > @MaxSkala THEN Otv ELSE 0 END) * Znak AS nad_skala
FROM (SELECT Sifra_Kup, ImeKup, Sifra_Za, CASE WHEN CAST(@Sifra_Za AS TEXT) = '2' THEN -1 ELSE 1 END AS Znak,
             Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) AS Otv,
             CAST(julianday(date(@Datum_Presm)) - julianday(Datum_Dosp) AS INTEGER) AS Den
      FROM KomintDok
      WHERE Sifra_Za IN ('1', '2') AND Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
        AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
        AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
        AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
        AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || Kto || ',%'))
GROUP BY Sifra_Kup
HAVING SUM(CASE WHEN Sifra_Za = CAST(@Sifra_Za AS TEXT) THEN 1 ELSE 0 END) > 0
ORDER BY Sifra_Kup;
