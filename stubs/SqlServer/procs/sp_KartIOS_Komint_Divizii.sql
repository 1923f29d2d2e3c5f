-- Stand-in for SQL Server: procedure sp_KartIOS_Komint_Divizii (IzvFin.KartIOS: the client card
-- a-kartkup / a-kartdob by divisions, Konfig divizspec D or T with "Po divizii" or a division
-- typed): the documents of sp_KartIOS_Komint (the client's financial and material documents of
-- the side asked, by dates, unit, account, journal type and sales person) of the division asked,
-- each with its division and the division's name, by division and date.
SELECT Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok, Broj_Dok AS broj_dok, BrojDok AS brojdok,
       Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp, Datum_Nal AS datum_nal, Sifra_Nal AS sifra_nal, Broj_Nal AS broj_nal,
       Sifra_Kup AS sifra_kup, ImeKup AS imekup, Kto AS kto, k.Sifra_Div AS sifra_div, COALESCE(v.ImeDiv, '') AS imediv,
       CAST(julianday(Datum_Dosp) - julianday(date(Datum_Dok)) AS INTEGER) AS rok, 0 AS kurs, CASE WHEN Izvor = 'F' THEN DokID END AS anid, Opis AS opis,
       Dolzi AS dolzi, Pobaruva AS pobaruva, Plateno_Dolzi AS plateno_dolzi, Plateno_Pobar AS plateno_pobar,
       Dolzi - Plateno_Dolzi - (Pobaruva - Plateno_Pobar) AS otvoreno
FROM KomintDok k LEFT JOIN Divizii v ON CAST(v.Sifra_Div AS TEXT) = k.Sifra_Div
WHERE Sifra_Kup = @Sifra_Kup AND (@Sifra_Za IS NULL OR Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER))
  AND (@Kto IS NULL OR Izvor = 'M' OR Kto = @Kto)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER))
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Div IS NULL OR k.Sifra_Div = CAST(@Sifra_Div AS TEXT))
ORDER BY k.Sifra_Div, Datum_Dok, Izvor, DokID;
