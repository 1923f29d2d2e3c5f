-- Stand-in for SQL Server: procedure sp_AnalKto_Od_Do (PodgKartAnal, the account card a-kartanal):
-- the analytical accounts (Anal) from @Kto_Od to @Kto_Do, by code, for which a card is made;
-- with @Sifra_OE or @Broj_Nal only those the ledger's lines (view GKStav) of that unit or journal
-- number book.
SELECT a.Kto_Anal, a.ImeAnal, a.Kto_Sint
FROM Anal a
WHERE a.Kto_Anal >= @Kto_Od AND a.Kto_Anal <= @Kto_Do
  AND ((@Sifra_OE IS NULL AND @Broj_Nal IS NULL)
       OR EXISTS (SELECT 1 FROM GKStav s WHERE s.Kto_Anal = a.Kto_Anal
                  AND (@Sifra_OE IS NULL OR s.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
                  AND (@Broj_Nal IS NULL OR s.Broj_Nal = CAST(@Broj_Nal AS INTEGER))))
ORDER BY a.Kto_Anal;
