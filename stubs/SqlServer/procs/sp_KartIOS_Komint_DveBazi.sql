-- Stand-in for SQL Server: procedure sp_KartIOS_Komint_DveBazi (IzvFin.KartIOS: the client card and
-- statement a-kartkup / a-kartdob with "Paralelna baza", Konfig Paralelna_Baza): the documents of
-- sp_KartIOS_Komint (the client's financial and material documents of the side asked, by
-- document, posting and due date, unit, account, journal type and sales person) of this database
-- (kojabaza 1) and of the parallel database @Baza2 (2), each with its database's name.
-- The stand-in keeps one database, wtrg: the parallel database @Baza2 adds documents only when it
-- names that one (then each comes twice, once from each, as on a server where it would be read
-- from both).
SELECT KojaBaza AS kojabaza, ImeBaza AS imebaza, Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok, Broj_Dok AS broj_dok, BrojDok AS brojdok,
       Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp, Datum_Nal AS datum_nal, Sifra_Nal AS sifra_nal, Broj_Nal AS broj_nal,
       Sifra_Kup AS sifra_kup, ImeKup AS imekup, Kto AS kto,
       CAST(julianday(Datum_Dosp) - julianday(date(Datum_Dok)) AS INTEGER) AS rok, 0 AS kurs, CASE WHEN Izvor = 'F' THEN DokID END AS anid, Opis AS opis,
       Dolzi AS dolzi, Pobaruva AS pobaruva, Plateno_Dolzi AS plateno_dolzi, Plateno_Pobar AS plateno_pobar,
       Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) AS otvoreno
FROM (SELECT k.*, 1 AS KojaBaza, 'wtrg' AS ImeBaza FROM KomintDok k
      UNION ALL SELECT k.*, 2, @Baza2 FROM KomintDok k WHERE lower(@Baza2) = 'wtrg') k
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
ORDER BY Datum_Dok, KojaBaza, Izvor, DokID;
