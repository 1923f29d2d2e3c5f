-- Stand-in for SQL Server: procedure sp_SpecIOS_DveBazi (IzvFin.SpecOtvSta: the open items of
-- buyers a-kup and suppliers a-dob with Konfig Paralelna_Baza): the open documents of sp_SpecIOS
-- (each client's documents not yet paid in full, by document type, document, due and posting
-- date, client code and name range, unit, accounts and external number) of this database (kojabaza
-- 1) and of the parallel database @Baza2 (2), each with its database's name.
-- The stand-in keeps one database, wtrg: the parallel database @Baza2 adds documents only when it
-- names that one (then each comes twice, once from each, as on a server where it would be read
-- from both).
SELECT KojaBaza AS kojabaza, ImeBaza AS imebaza, Sifra_Kup AS sifra_kup, ImeKup AS imekup, Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok,
       Broj_Dok AS broj_dok, BrojDok AS brojdok, Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp, Kto AS kto,
       Dolzi AS dolzi, Pobaruva AS pobaruva, Plateno_Dolzi + Plateno_Pobar AS plateno,
       Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) AS otvoreno,
       CAST(julianday('now', 'localtime', 'start of day') - julianday(Datum_Dosp) AS INTEGER) AS denovi
FROM (SELECT k.*, 1 AS KojaBaza, 'wtrg' AS ImeBaza FROM KomintDok k
      UNION ALL SELECT k.*, 2, @Baza2 FROM KomintDok k WHERE lower(@Baza2) = 'wtrg') KomintDok
WHERE Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) <> 0
  AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT)) AND (@Sifra_Dok IS NULL OR Sifra_Dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Ime_Kup_Od IS NULL OR ImeKup >= @Ime_Kup_Od) AND (@Ime_Kup_Do IS NULL OR ImeKup <= @Ime_Kup_Do)
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@KoiKta IS NULL OR ',' || replace(replace(@KoiKta, '''', ''), ' ', '') || ',' LIKE '%,' || CASE WHEN Izvor = 'M' AND Kto = ''
       THEN (SELECT rtrim(substr(t.KoeKto || ' ', 1, instr(t.KoeKto || ' ', ' ') - 1)) FROM TipDok t WHERE t.Sifra_dok = KomintDok.Sifra_Dok)
       ELSE Kto END || ',%'
       OR (Izvor = 'M' AND Kto = '' AND IFNULL((SELECT t.KoeKto FROM TipDok t WHERE t.Sifra_dok = KomintDok.Sifra_Dok), '') = ''))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (COALESCE(@BrojDok, '') = '' OR BrojDok = @BrojDok)
ORDER BY Sifra_Kup, KojaBaza, CASE WHEN @Podred LIKE '%V' THEN Datum_Dosp ELSE Datum_Dok END, Izvor, DokID;
