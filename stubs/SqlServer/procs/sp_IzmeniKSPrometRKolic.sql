-- Stand-in for SQL Server: procedure sp_IzmeniKSPrometRKolic (a-raskn-norm-prom): the day's
-- turnover of unit @Sifra_OE on @Datum marked as broken down: its bills whose type may be broken
-- down are blocked, but not those holding an article of @Sifra_ArtNemaRaskn (no norm; by commas).
UPDATE Dokr SET Blokiran = 'D'
WHERE Sifra_oe = @Sifra_OE AND date(Datum_dok) = date(@Datum) AND COALESCE(Blokiran, '') <> 'D'
  AND Sifra_dok IN (SELECT Sifra_dok FROM TipDok WHERE MozeRasknKaf = 'D')
  AND NOT EXISTS (SELECT 1 FROM Stavr s WHERE s.DokrID = Dokr.DokrID
      AND instr(',' || COALESCE(@Sifra_ArtNemaRaskn, '') || ',', ',' || s.Sifra_Art || ',') > 0);
