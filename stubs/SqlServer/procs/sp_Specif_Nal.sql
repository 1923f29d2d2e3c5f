-- Stand-in for SQL Server: procedure sp_Specif_Nal @Sifra_Nal, @Sifra_OE, @Broj_Nal_Od,
-- @Broj_Nal_Do, @Datum_Nal_Od, @Datum_Nal_Do, @Sifra_Za, @Kto (IzvNal.SpecNal, a-specnal): the
-- clients' financial documents (ANFINDOK) of the journals of a type, numbers and days, of buyers
-- (1) or suppliers (2), by account.
SELECT f.Sifra_Nal, f.Broj_Nal, f.Datum_Nal, f.Sifra_OE, f.Sifra_Dok, t.ImeDok, f.Broj_Dok, f.BrojDok, f.Datum_Dok,
       f.Kto, f.Sifra_Za, f.Sifra_Kup, k.ImeKup, f.Dolzi, f.Pobaruva, f.Danok1, f.Danok2, f.Opis
FROM ANFINDOK f
LEFT JOIN TipDok t ON t.Sifra_dok = f.Sifra_Dok
LEFT JOIN Komint k ON k.Sifra_Kup = f.Sifra_Kup
WHERE (@Sifra_Nal IS NULL OR f.Sifra_Nal = @Sifra_Nal)
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE)
  AND (@Broj_Nal_Od IS NULL OR f.Broj_Nal >= @Broj_Nal_Od)
  AND (@Broj_Nal_Do IS NULL OR f.Broj_Nal <= @Broj_Nal_Do)
  AND (@Datum_Nal_Od IS NULL OR date(f.Datum_Nal) >= date(@Datum_Nal_Od))
  AND (@Datum_Nal_Do IS NULL OR date(f.Datum_Nal) <= date(@Datum_Nal_Do))
  AND (@Sifra_Za IS NULL OR f.Sifra_Za = CAST(@Sifra_Za AS TEXT))
  AND (@Kto IS NULL OR f.Kto = @Kto)
ORDER BY f.Sifra_Nal, f.Broj_Nal, f.Datum_Dok, f.AnID;
