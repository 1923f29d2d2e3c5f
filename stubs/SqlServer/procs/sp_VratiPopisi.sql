-- Stand-in for SQL Server: procedure sp_VratiPopisi @DatumOd, @DatumDo, @Koi_OE: the stock counts
-- between two days (of the units in the list @Koi_OE, '1,2'), code and text for a pick list.
SELECT IDPopis AS Kluc, Sifra_Oe || ' ' || Datum || ' ' || IFNULL(Opis, '') AS Ime FROM Popis
WHERE (@DatumOd IS NULL OR date(Datum) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(Datum) <= date(@DatumDo))
  AND (@Koi_OE IS NULL OR ',' || replace(@Koi_OE, ' ', '') || ',' LIKE '%,' || Sifra_Oe || ',%')
ORDER BY Datum, Sifra_Oe;
