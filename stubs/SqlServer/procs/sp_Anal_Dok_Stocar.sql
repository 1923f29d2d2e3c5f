-- Stand-in for SQL Server: procedure sp_Anal_Dok_Stocar, the analytics of livestock documents
-- (a-anal-dok-stocar, IzvMater.PreglAnalDokStocar): each animal line with its document, cost
-- centre, division and breed, by date range (absent: all dates), unit, division, cost centre,
-- direction, document type and number range.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       s.Tip, s.VlIzl, s.Sifra_TrosM, t.ImeTrosM, s.Sifra_Div, v.ImeDiv, s.BrMarkica, s.Broj, s.Tezina, s.Cena,
       s.Tezina * s.Cena AS Iznos, s.Sif_Rasa, r.ImeRasa, s.BrMarkicaMajka, s.BrMarkicaTatko, s.Datum
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = s.Sifra_TrosM
LEFT JOIN Divizii v ON v.Sifra_Div = s.Sifra_Div
LEFT JOIN Rasa r ON r.Sif_Rasa = s.Sif_Rasa
WHERE (@Datum_Od IS NULL OR d.Datum_dok >= @Datum_Od) AND (@Datum_Do IS NULL OR d.Datum_dok <= @Datum_Do)
  AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe)
  AND (@Sifra_Div IS NULL OR s.Sifra_Div = @Sifra_Div)
  AND (@Sifra_TrosM IS NULL OR s.Sifra_TrosM = @Sifra_TrosM)
  AND (@VlIzl IS NULL OR s.VlIzl = @VlIzl)
  AND (@Sifra_Dok IS NULL OR d.Sifra_dok = @Sifra_Dok)
  AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= @Broj_Dok_Od) AND (@Broj_Dok_DO IS NULL OR d.Broj_dok <= @Broj_Dok_DO)
ORDER BY d.Datum_dok, d.Sifra_dok, d.Broj_dok, s.Rbr;
