-- Stand-in for SQL Server: procedure sp_SintKto_Od_Do (PodgKartAnal, the synthetic account card
-- a-kartsint): the synthetic accounts from @Kto_Od to @Kto_Do, by code, for which a card is made:
-- those of Sint and those the analytical accounts (Anal) name; with @Sifra_OE or @Broj_Nal only
-- those the ledger's lines (view GKStav) of that unit or journal number book.
SELECT k.Kto_Sint, COALESCE((SELECT i.ImeSint FROM Sint i WHERE i.Kto_Sint = k.Kto_Sint), '') AS ImeSint
FROM (SELECT Kto_Sint FROM Sint UNION SELECT Kto_Sint FROM Anal WHERE COALESCE(Kto_Sint, '') <> '') k
WHERE k.Kto_Sint >= @Kto_Od AND k.Kto_Sint <= @Kto_Do
  AND ((@Sifra_OE IS NULL AND @Broj_Nal IS NULL)
       OR EXISTS (SELECT 1 FROM GKStav s WHERE s.Kto_Sint = k.Kto_Sint
                  AND (@Sifra_OE IS NULL OR s.Sifra_OE = CAST(@Sifra_OE AS INTEGER))
                  AND (@Broj_Nal IS NULL OR s.Broj_Nal = CAST(@Broj_Nal AS INTEGER))))
ORDER BY k.Kto_Sint;
