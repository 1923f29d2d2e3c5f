-- Stand-in for SQL Server: procedure sp_BarajDok_GLK @Opis, @DelOpis, @DelOpis2, @Iznos_Od, @Iznos_Do
-- (PodgBarajDok, a-barajdok with "GLK" chosen): the postings of the general ledger (GStav) whose
-- description is @Opis, holds @DelOpis, whose second description holds @DelOpis2, and whose amount
-- is from @Iznos_Od to @Iznos_Do, each filter left out when NULL, by journal date.
SELECT COALESCE(Opis2, '') AS Opis2, COALESCE(Opis, '') AS Opis, Datum_Nal, Dolzi, Pobaruva, Sifra_Nal, Broj_Nal, Kto_Anal
FROM GStav
WHERE (@Opis IS NULL OR Opis = @Opis)
  AND (@DelOpis IS NULL OR Opis LIKE '%' || @DelOpis || '%')
  AND (@DelOpis2 IS NULL OR Opis2 LIKE '%' || @DelOpis2 || '%')
  AND (@Iznos_Od IS NULL OR Dolzi + Pobaruva BETWEEN @Iznos_Od AND COALESCE(@Iznos_Do, @Iznos_Od))
ORDER BY Datum_Nal, Sifra_Nal, Broj_Nal, GStID;
