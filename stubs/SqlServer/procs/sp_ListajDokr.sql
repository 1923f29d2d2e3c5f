-- Stand-in for SQL Server: procedure sp_ListajDokr @KonKade, @Sifra_Oe, @Sifra_Dok, @Broj_Dok,
-- @Sifra_Oe_Sleden OUTPUT, @Sifra_Dok_Sleden OUTPUT, @Broj_Dok_Sleden OUTPUT (UnvListajDok; the
-- arrows of a-matdok and the calculation screens with Konfig listaj_dokr_maska D): the document of
-- the same unit and type that @KonKade asks for from @Broj_Dok (Dokr): Sleden the next number,
-- Prethoden the one before, Prv the first, Posleden the last; no row when there is none.
SELECT Sifra_oe AS Sifra_Oe_Sleden, Sifra_dok AS Sifra_Dok_Sleden, Broj_dok AS Broj_Dok_Sleden
FROM Dokr
WHERE Sifra_oe = @Sifra_Oe AND Sifra_dok = @Sifra_Dok
  AND (@KonKade IN ('Prv', 'Posleden')
       OR (@KonKade = 'Sleden' AND Broj_dok > @Broj_Dok)
       OR (@KonKade = 'Prethoden' AND Broj_dok < @Broj_Dok))
ORDER BY CASE WHEN @KonKade IN ('Prethoden', 'Posleden') THEN -Broj_dok ELSE Broj_dok END
LIMIT 1;
