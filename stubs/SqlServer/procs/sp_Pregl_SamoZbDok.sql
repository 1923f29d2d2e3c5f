-- Stand-in for SQL Server: procedure sp_Pregl_SamoZbDok, the collective invoices to print
-- (a-pregl-zbdok "Pec tov list" and "Pec komdok hrana", IzvMater.VratiZbDokr, which reads Sifra_Oe,
-- Sifra_Dok and Broj_Dok of each row): the stored collective invoices (DokrZb), one row each, with
-- the filters of sp_Pregl_ZbDok: unit, period (@Datum_Od, @Datum_Do, when sent), number range, types
-- (@Sifra_Dok, a comma list), carrier (@Markiran 'D' only with one, 'N' only without; @Sifra_Prev),
-- the client's city, sales rep and client.
SELECT z.Sifra_OE AS Sifra_Oe, z.Sifra_Dok, z.Broj_Dok, z.Datum_Dok, z.Sifra_Kup, k.ImeKup, z.Sifra_Pat, z.Sifra_Prev, z.Toc200
FROM DokrZb z
LEFT JOIN Komint k ON k.Sifra_Kup = z.Sifra_Kup
WHERE (@Sifra_OE IS NULL OR z.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(z.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(z.Datum_Dok) <= date(@Datum_Do))
  AND (@Broj_Dok_Od IS NULL OR z.Broj_Dok >= CAST(@Broj_Dok_Od AS INTEGER)) AND (@Broj_Dok_Do IS NULL OR z.Broj_Dok <= CAST(@Broj_Dok_Do AS INTEGER))
  AND (@Sifra_Dok IS NULL OR instr(',' || replace(@Sifra_Dok, ' ', '') || ',', ',' || z.Sifra_Dok || ',') > 0)
  AND (IFNULL(@Markiran, '') NOT IN ('D', 'N') OR (@Markiran = 'D' AND IFNULL(z.Sifra_Prev, '') <> '') OR (@Markiran = 'N' AND IFNULL(z.Sifra_Prev, '') = ''))
  AND (@Sifra_Prev IS NULL OR z.Sifra_Prev = @Sifra_Prev)
  AND (@Sifra_Grad IS NULL OR k.Sifra_Grad = @Sifra_Grad) AND (@Sifra_Pat IS NULL OR z.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Kup IS NULL OR z.Sifra_Kup = @Sifra_Kup)
ORDER BY z.Sifra_OE, z.Sifra_Dok, z.Broj_Dok;
