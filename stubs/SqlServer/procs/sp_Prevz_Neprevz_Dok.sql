-- Stand-in for SQL Server: procedure sp_Prevz_Neprevz_Dok, the taken-over and not taken-over
-- documents (a-prevz-neprevz-dok, IzvMater.PreglPrevzNeprevzDok): each document header (Dokr)
-- with its type's name, client and whether it was taken over (Prenesen 'D'), by date range
-- (absent: all dates), unit, document type and number range; @Prevz D only the taken over, N
-- only the others, absent both.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, COALESCE(t.ImeDok, '') AS ImeDok, d.Broj_dok AS Broj_Dok,
       d.Datum_dok AS Datum_Dok, COALESCE(d.Sifra_Kup, '') AS Sifra_Kup, COALESCE(k.ImeKup, '') AS ImeKup,
       CASE WHEN d.Prenesen = 'D' THEN 'D' ELSE 'N' END AS Prevzemen
FROM Dokr d LEFT JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe) AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= @Broj_Dok_Do)
  AND (@Prevz IS NULL OR (CASE WHEN d.Prenesen = 'D' THEN 'D' ELSE 'N' END) = @Prevz)
ORDER BY d.Sifra_oe, d.Datum_dok, d.Sifra_dok, d.Broj_dok;
