-- Stand-in for SQL Server: procedure sp_Kniga_Fakt (IzvNal.KngFkt, PodgKnigaFakt a-knfakt: the book
-- of incoming, @Sifra_Za 2, or outgoing, 1, invoices): the clients' material (Dokr) and financial
-- (ANFINDOK) documents with tax (view KomintDok), by document and journal date, journal type and
-- number, unit and account; the base is the amount less its tax.
SELECT Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok, Broj_Dok AS broj_dok, BrojDok AS brojdok,
       Datum_Dok AS datum_dok, Sifra_Kup AS sifra_kup, ImeKup AS imekup, Kto AS kto,
       Dolzi + Pobaruva AS iznos, Dolzi + Pobaruva - Danok1 - Danok2 AS osnovica, Danok1 AS danok1, Danok2 AS danok2,
       Sifra_Nal AS sifra_nal, Broj_Nal AS broj_nal
FROM KomintDok
WHERE Sifra_Za = CAST(@Sifra_Za AS TEXT) AND (Izvor = 'M' OR Danok1 + Danok2 <> 0)
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)) AND (@Broj_Nal IS NULL OR Broj_Nal = CAST(@Broj_Nal AS INTEGER))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto IS NULL OR Kto = @Kto)
ORDER BY Datum_Dok, Sifra_OE, Sifra_Dok, Broj_Dok;
