-- Stand-in for SQL Server: procedure sp_Blagajnicki_Izv_Sum (IzvFin.BlagIzv, a-blag_izv, the
-- subreport of a statement with entries in foreign currency): per currency of the entries (KasStav)
-- of journal type @Sifra_Nal, unit and account, in denars and in the currency, the balance of the
-- statements dated before @Datum_Nal (their journal's date, Nalozi), what the statements of that
-- date received and paid out, and the balance after them.
SELECT KojaVal AS kojaval,
       SUM(CASE WHEN d < date(@Datum_Nal) THEN Dolzi - Pobaruva ELSE 0 END) AS preth_sost,
       SUM(CASE WHEN d = date(@Datum_Nal) THEN Dolzi ELSE 0 END) AS primeno,
       SUM(CASE WHEN d = date(@Datum_Nal) THEN Pobaruva ELSE 0 END) AS isplateno,
       SUM(Dolzi - Pobaruva) AS sostojba,
       SUM(CASE WHEN d < date(@Datum_Nal) THEN Dev_Dolzi - Dev_Pobar ELSE 0 END) AS dev_preth_sost,
       SUM(CASE WHEN d = date(@Datum_Nal) THEN Dev_Dolzi ELSE 0 END) AS dev_primeno,
       SUM(CASE WHEN d = date(@Datum_Nal) THEN Dev_Pobar ELSE 0 END) AS dev_isplateno,
       SUM(Dev_Dolzi - Dev_Pobar) AS dev_sostojba
FROM (SELECT k.*, date(n.Datum_Nal) AS d FROM KasStav k JOIN Nalozi n ON n.Sifra_Nal = k.Sifra_Nal AND n.Broj_Nal = k.Broj_Nal) k
WHERE COALESCE(KojaVal, '') <> '' AND d <= date(@Datum_Nal)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto_Anal IS NULL OR Kto_Anal = @Kto_Anal)
  AND (@TipBlag IS NULL OR TipBlag = @TipBlag)
GROUP BY KojaVal ORDER BY KojaVal;
