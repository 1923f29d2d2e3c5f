-- Stand-in for SQL Server: procedure sp_PreglMaslenost (a-pregl-merenja_za_art): the fat and
-- protein measured per supplier, day and article (MerenjaZaArt, typed in a-merenjazaart), of one
-- supplier or all (@Sifra_Kup NULL), in the period (a NULL bound is open).
SELECT m.Sifra_Kup, k.ImeKup, m.Datum, m.Sifra_Art, a.ImeArt, m.Vrednost, m.Proteini
FROM MerenjaZaArt m LEFT JOIN Komint k ON k.Sifra_Kup = m.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = m.Sifra_Art
WHERE (@Sifra_Kup IS NULL OR m.Sifra_Kup = @Sifra_Kup)
  AND (@Datum_Od IS NULL OR m.Datum >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR m.Datum <= date(@Datum_Do))
ORDER BY m.Sifra_Kup, m.Datum, m.Sifra_Art;
