-- Stand-in for SQL Server: procedure sp_Kniga_Fakt_Naplata (PodgKnigaFaktNapl a-napl: the collection
-- of invoices): each client's invoices (debit documents of @Sifra_Za, view KomintDok) with what is
-- paid of them and what is still open, by document, journal and due date, journal and document
-- type, unit, account, sales rep and client range.
SELECT Sifra_Kup AS sifra_kup, ImeKup AS imekup, Sifra_OE AS sifra_oe, Sifra_Dok AS sifra_dok, ImeDok AS imedok,
       Broj_Dok AS broj_dok, BrojDok AS brojdok, Datum_Dok AS datum_dok, Datum_Dosp AS datum_dosp,
       Dolzi AS iznos, Plateno_Dolzi AS naplateno, Dolzi - Plateno_Dolzi AS nenaplateno
FROM KomintDok
WHERE Sifra_Za = CAST(@Sifra_Za AS TEXT) AND Dolzi <> 0
  AND (@Datum_Dok_Od IS NULL OR Datum_Dok >= @Datum_Dok_Od) AND (@Datum_Dok_Do IS NULL OR Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR Datum_Nal >= @Datum_Nal_Od) AND (@Datum_Nal_Do IS NULL OR Datum_Nal <= @Datum_Nal_Do)
  AND (@Datum_Dosp_Od IS NULL OR Datum_Dosp >= date(@Datum_Dosp_Od)) AND (@Datum_Dosp_Do IS NULL OR Datum_Dosp <= date(@Datum_Dosp_Do))
  AND (@Sifra_Nal IS NULL OR Sifra_Nal = CAST(@Sifra_Nal AS INTEGER)) AND (@Sifra_Dok IS NULL OR Sifra_Dok = CAST(@Sifra_Dok AS INTEGER))
  AND (@Sifra_OE IS NULL OR Sifra_OE = CAST(@Sifra_OE AS INTEGER)) AND (@Kto IS NULL OR Kto = @Kto)
  AND (@Sifra_Pat IS NULL OR Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Kup_Od IS NULL OR Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR Sifra_Kup <= @Sifra_Kup_Do)
ORDER BY Sifra_Kup, Datum_Dok, Sifra_Dok, Broj_Dok;
