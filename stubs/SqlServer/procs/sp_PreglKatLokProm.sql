-- Stand-in for SQL Server: procedure sp_PreglKatLokProm @Datum_Od, @Datum_Do, @Sif_Art_Od,
-- @Sif_Art_Do, @Komint_Od, @Komint_Do, @Podgrupa, @Grupa, @Sifra_Drg, @Nova_Lok: the changes of the
-- articles' locations (KatLokProm, report crArtPromLok), each filter NULL for all.
SELECT l.Sifra_Art, IFNULL(k.ImeArt, '') AS ImeArt, IFNULL(l.Stara_Lok, '') AS Stara_Lok, l.Nova_Lok,
       IFNULL(k.lokacija, '') AS Lokacija, l.Datum, IFNULL(l.Opis_Dok, '') AS Opis_Dok,
       IFNULL(l.Sifra_Kup, '') AS Sifra_Kup, IFNULL(c.ImeKup, '') AS ImeKup
FROM KatLokProm l LEFT JOIN KatArt k ON k.Sifra_Art = l.Sifra_Art LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.sifra_podg
     LEFT JOIN Komint c ON c.Sifra_Kup = l.Sifra_Kup
WHERE (@Datum_Od IS NULL OR date(l.Datum) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(l.Datum) <= date(@Datum_Do))
  AND (@Sif_Art_Od IS NULL OR l.Sifra_Art >= @Sif_Art_Od) AND (@Sif_Art_Do IS NULL OR l.Sifra_Art <= @Sif_Art_Do)
  AND (@Komint_Od IS NULL OR l.Sifra_Kup >= @Komint_Od) AND (@Komint_Do IS NULL OR l.Sifra_Kup <= @Komint_Do)
  AND (@Podgrupa IS NULL OR k.sifra_podg = @Podgrupa) AND (@Grupa IS NULL OR p.Sifra_Gr = @Grupa)
  AND (@Sifra_Drg IS NULL OR k.sifra_drg = @Sifra_Drg) AND (@Nova_Lok IS NULL OR l.Nova_Lok = @Nova_Lok)
ORDER BY l.Sifra_Art, l.Datum;
