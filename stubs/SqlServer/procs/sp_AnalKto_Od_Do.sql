-- Stand-in for SQL Server: procedure sp_AnalKto_Od_Do (PodgKartAnal, a-kartanal): the analytic
-- accounts from @Kto_Od to @Kto_Do that have postings (GStav), in unit @Sifra_OE and journal number
-- @Broj_Nal when given; the screen prints one account card per row (Kto_Anal, ImeAnal).
SELECT a.Kto_Anal, a.ImeAnal
FROM Anal a
WHERE a.Kto_Anal BETWEEN @Kto_Od AND @Kto_Do
  AND EXISTS (SELECT 1 FROM GStav g WHERE g.Kto_Anal = a.Kto_Anal
              AND (@Sifra_OE IS NULL OR g.Sifra_OE = @Sifra_OE)
              AND (@Broj_Nal IS NULL OR g.Broj_Nal = @Broj_Nal))
ORDER BY a.Kto_Anal;
