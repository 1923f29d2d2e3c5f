-- Stand-in for SQL Server: procedure sp_PreglDnevnik (IzvMatic.PregDnevnik, a-preg_dnev): the journal of
-- events (Dnevnik) with the client, the dates and types of the event and of the next one, the number
-- range and the client's salesman; one row an event.
SELECT d.IdDnevnik, d.Sifra_Kup, k.ImeKup, d.Datum_Akt, d.Tip_Akt, d.Opis_Akt, d.Datum_SlAkt, d.Tip_SlAkt, d.Opis_SlAkt, d.DodadenOd
FROM Dnevnik d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@Datum_AktOd IS NULL OR date(d.Datum_Akt) >= date(@Datum_AktOd)) AND (@Datum_AktDo IS NULL OR date(d.Datum_Akt) <= date(@Datum_AktDo))
  AND (@Datum_SlAktOd IS NULL OR date(d.Datum_SlAkt) >= date(@Datum_SlAktOd)) AND (@Datum_SlAktDo IS NULL OR date(d.Datum_SlAkt) <= date(@Datum_SlAktDo))
  AND (@Tip_Akt IS NULL OR d.Tip_Akt = @Tip_Akt) AND (@Tip_SlAkt IS NULL OR d.Tip_SlAkt = @Tip_SlAkt)
  AND (@Id_Od IS NULL OR d.IdDnevnik >= @Id_Od) AND (@Id_Do IS NULL OR d.IdDnevnik <= @Id_Do)
  AND (@Sifra_Pat IS NULL OR k.Sifra_Pat = @Sifra_Pat)
ORDER BY d.Datum_Akt, d.IdDnevnik;
