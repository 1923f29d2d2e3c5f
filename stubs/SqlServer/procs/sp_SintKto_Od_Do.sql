-- Stand-in for SQL Server: procedure sp_SintKto_Od_Do (PodgKartAnal, a-kartsint): the synthetic
-- accounts from @Kto_Od to @Kto_Do whose analytic accounts have postings (GStav), in unit
-- @Sifra_OE and journal number @Broj_Nal when given; one card per row (Kto_Sint, ImeSint).
SELECT s.Kto_Sint, s.ImeSint
FROM Sint s
WHERE s.Kto_Sint BETWEEN @Kto_Od AND @Kto_Do
  AND EXISTS (SELECT 1 FROM GStav g JOIN Anal a ON a.Kto_Anal = g.Kto_Anal
              WHERE a.Kto_Sint = s.Kto_Sint
              AND (@Sifra_OE IS NULL OR g.Sifra_OE = @Sifra_OE)
              AND (@Broj_Nal IS NULL OR g.Broj_Nal = @Broj_Nal))
ORDER BY s.Kto_Sint;
