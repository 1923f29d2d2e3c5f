-- Stand-in for SQL Server: procedure sp_Preg_FinNal @Sifra_Nal, @Datum_Nal, @Sifra_Za, @Broj_Nal,
-- @Sifra_OE, @DaliDev OUTPUT (IzvNal.NalogFin, a-nalog): the clients' financial documents of a
-- journal (or, without a number, of the journals of that type and day), of buyers (1) or
-- suppliers (2) or both (''); @DaliDev 'D' when one is in a foreign currency.
SELECT CASE WHEN EXISTS (SELECT 1 FROM ANFINDOK WHERE Sifra_Nal = @Sifra_Nal AND IFNULL(KojaVal, '') <> ''
    AND (@Broj_Nal IS NULL AND date(Datum_Nal) = date(@Datum_Nal) OR Broj_Nal = @Broj_Nal)) THEN 'D' ELSE 'N' END AS DaliDev;
SELECT f.Sifra_Nal, f.Broj_Nal, f.Datum_Nal, f.Sifra_OE, f.Sifra_Dok, t.ImeDok, f.Broj_Dok, f.BrojDok, f.Datum_Dok, f.Rok,
       f.Kto, f.Sifra_Za, f.Sifra_Kup, k.ImeKup, f.Dolzi, f.Pobaruva, f.Dev_Dolzi, f.Dev_Pobaruva, f.KojaVal,
       f.Danok1, f.Danok2, f.Opis
FROM ANFINDOK f
LEFT JOIN TipDok t ON t.Sifra_dok = f.Sifra_Dok
LEFT JOIN Komint k ON k.Sifra_Kup = f.Sifra_Kup
WHERE f.Sifra_Nal = @Sifra_Nal
  AND (@Broj_Nal IS NULL AND date(f.Datum_Nal) = date(@Datum_Nal) OR f.Broj_Nal = @Broj_Nal)
  AND (IFNULL(@Sifra_Za, '') = '' OR f.Sifra_Za = @Sifra_Za)
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE)
ORDER BY f.Broj_Nal, f.Datum_Dok, f.AnID;
