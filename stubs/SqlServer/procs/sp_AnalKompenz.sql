-- Stand-in for SQL Server: procedure sp_AnalKompenz (PodgAnalKompenz a-komp_anal: the analysis of
-- compensations): each compensation (Kompenz) with its client and what its items (KompStav) close
-- on the buyer's (Dolzi) and supplier's (Pobaruva) side; by number range, date and client.
-- @PrikPatnik ('D' shows the salesman, IzvFin.AnalKompenz) is a display choice; Kompenz keeps no salesman.
SELECT k.Broj_Komp AS broj_komp, k.Datum_Komp AS datum_komp, k.Sifra_Kup AS sifra_kup, COALESCE(m.ImeKup, '') AS imekup, k.Opis AS opis,
       COALESCE(SUM(s.Dolzi), 0) AS dolzi, COALESCE(SUM(s.Pobaruva), 0) AS pobaruva
FROM Kompenz k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup LEFT JOIN KompStav s ON s.Broj_Komp = k.Broj_Komp
WHERE (@Broj_Od IS NULL OR k.Broj_Komp >= CAST(@Broj_Od AS INTEGER)) AND (@Broj_Do IS NULL OR k.Broj_Komp <= CAST(@Broj_Do AS INTEGER))
  AND (@Datum_Od IS NULL OR k.Datum_Komp >= @Datum_Od) AND (@Datum_Do IS NULL OR k.Datum_Komp <= @Datum_Do)
  AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup)
GROUP BY k.Broj_Komp, k.Datum_Komp, k.Sifra_Kup, m.ImeKup, k.Opis
ORDER BY k.Broj_Komp;
