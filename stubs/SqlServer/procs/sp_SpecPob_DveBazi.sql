-- Stand-in for SQL Server: procedure sp_SpecPob_DveBazi (IzvFin.SpecNenplPob: the unpaid documents
-- by age a-nepl_fakt with Konfig Paralelna_Baza): per database (kojabaza 1 this one, 2 the parallel
-- database @Baza2) and client the open amount of sp_SpecPob (documents up to @Datum_Dok_Do and
-- posted up to @Datum_Nal_Do, buyers @Sifra_Za 1 or suppliers 2) split into not yet due, due up to
-- @MaxSkala days and due longer, as of @Datum_Presm; by client range, unit and accounts. The stand-
-- in keeps one database, wtrg: the parallel database @Baza2 adds documents only when it names that
-- one (then each comes twice, once from each, as on a server where it would be read from both).
SELECT KojaBaza AS kojabaza, Sifra_Kup AS sifra_kup, ImeKup AS imekup,
       SUM(Otv) AS saldo,
       SUM(CASE WHEN Den <= 0 THEN Otv ELSE 0 END) AS nedospeano,
       SUM(CASE WHEN Den > 0 AND Den <= @MaxSkala THEN Otv ELSE 0 END) AS do_skala,
       SUM(CASE WHEN Den > @MaxSkala THEN Otv ELSE 0 END) AS nad_skala
FROM (SELECT KojaBaza, Sifra_Kup, ImeKup, (Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar)) * CASE WHEN Sifra_Za = '2' THEN -1 ELSE 1 END AS Otv,
             CAST(julianday(date(@Datum_Presm)) - julianday(Datum_Dosp) AS INTEGER) AS Den
      FROM (SELECT k.*, 1 AS KojaBaza FROM KomintDok k
            UNION ALL SELECT k.*, 2 FROM KomintDok k WHERE lower(@Baza2) = 'wtrg') KomintDok
      WHERE Sifra_Za = CAST(@Sifra_Za AS TEXT) AND Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
        AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
        AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
        AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
        AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
        AND (@KoiKta IS NULL OR Izvor = 'M' OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || Kto || ',%'))
GROUP BY KojaBaza, Sifra_Kup, ImeKup
ORDER BY Sifra_Kup, KojaBaza;
