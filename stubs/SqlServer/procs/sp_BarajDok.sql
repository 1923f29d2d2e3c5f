-- Stand-in for SQL Server: procedure sp_BarajDok @Mat_Fin, @ExtBr, @DelExtBr, @Broj_Dok, @Iznos_Od,
-- @Iznos_Do, @Ispratnica (PodgBarajDok, a-barajdok): finds goods documents (M, Dokr) or clients'
-- financial documents (F, FinDok) by their external number (whole or a part), internal number,
-- amount range and dispatch note, with their journal and what is paid; @Sifra_Kup (the journal entry's
-- Ctrl+P check, UnvPreglBrDok.ProveriBrojDok, sends its client) only that client's documents.
SELECT Sifra_OE AS Sifra_oe, Sifra_Dok, Broj_Dok, BrojDok AS ExtBrDok, Datum_Dok, Dolzi, Pobaruva, Sifra_Kup, ImeKup,
       CASE WHEN IFNULL(Broj_Nal, 0) = 0 THEN '' ELSE Sifra_Nal || '/' || Broj_Nal END AS Nalog, Kto,
       Plateno_Dolzi + Plateno_Pobar AS Plateno
FROM FinDok
WHERE @Mat_Fin = 'F'
  AND (@ExtBr IS NULL OR BrojDok = @ExtBr)
  AND (@DelExtBr IS NULL OR BrojDok LIKE '%' || @DelExtBr || '%')
  AND (@Broj_Dok IS NULL OR Broj_Dok = CAST(@Broj_Dok AS INTEGER))
  AND (@Iznos_Od IS NULL OR Dolzi + Pobaruva BETWEEN @Iznos_Od AND @Iznos_Do)
  AND @Ispratnica IS NULL
  AND (@Sifra_Kup IS NULL OR Sifra_Kup = @Sifra_Kup)
UNION ALL
SELECT d.Sifra_oe, d.Sifra_dok, d.Broj_dok, IFNULL(d.Identif_Br, ''), d.Datum_dok,
       CASE WHEN d.VlIzl = 'I' THEN d.Toc200 ELSE 0 END, CASE WHEN d.VlIzl = 'I' THEN 0 ELSE d.Toc200 END, d.Sifra_Kup, k.ImeKup,
       CASE WHEN IFNULL(d.Broj_nal, 0) = 0 THEN '' ELSE d.Sifra_nal || '/' || d.Broj_nal END, d.Kto, 0
FROM Dokr d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE @Mat_Fin = 'M'
  AND (@ExtBr IS NULL OR d.Identif_Br = @ExtBr)
  AND (@DelExtBr IS NULL OR d.Identif_Br LIKE '%' || @DelExtBr || '%')
  AND (@Broj_Dok IS NULL OR d.Broj_dok = CAST(@Broj_Dok AS INTEGER))
  AND (@Iznos_Od IS NULL OR d.Toc200 BETWEEN @Iznos_Od AND @Iznos_Do)
  AND (@Ispratnica IS NULL OR d.Ispratnica = @Ispratnica)
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
ORDER BY 5, 1, 2, 3;
