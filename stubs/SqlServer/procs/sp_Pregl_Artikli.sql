-- Stand-in for SQL Server: procedure sp_Pregl_Artikli (a-pregart with "Art/Str", PodgArt -> IzvMatic.SifArt,
-- the detailed report crPrKatartStrana): per article (KatArt) its whole card: names, unit, tax with its
-- rate (Tarifi), subgroup and group, brand (DrgPodel), supplier (Komint), alternative code, barcode,
-- location, weight, the purchase, invoice, wholesale, retail and other prices, the margin and whether
-- it is active. Filters as sp_Katart_Pregled but with the code range @Sifra_Art_Od/@Sifra_Art_Do:
-- subgroup, group, tax, location, division, hierarchy, active, seasonal, promotional, for-PDA, the
-- divisions Drugo1..7 and the dates added (@DatDodOd..Do) and changed (@DatIzmOd..Do); @Podred
-- IME/BRAND/GRUPA/PODGRUPA/ASIFRA orders by that column, otherwise by code. With @PrikHierarhii 'D'
-- (the report by categories) also the article's category (KatHier) and the two above it, by which
-- the rows are then ordered first.
SELECT a.Sifra_Art, a.ImeArt AS ImeArt, IFNULL(a.ImeArt2, '') AS ImeArt2, a.EdMera AS EdMera, a.Sifra_Tar AS Sifra_Tar,
       IFNULL(t.ProcOsn, 0) AS ProcOsn, a.Sifra_Podg AS Sifra_Podg, IFNULL(p.Ime_Podg, '') AS Ime_Podg,
       IFNULL(p.Sifra_Gr, '') AS Sifra_Gr, IFNULL(g.Ime_Gr, '') AS Ime_Gr, a.Sifra_Drg AS Sifra_Drg, IFNULL(b.Ime, '') AS ImeBrand,
       IFNULL(a.Kto, '') AS Kto, IFNULL(d.ImeKup, '') AS ImeDob, IFNULL(a.Alt_Sifra, '') AS Alt_Sifra, IFNULL(a.Nom, '') AS Nom,
       IFNULL(a.Lokacija, '') AS Lokacija, a.Tezina AS Tezina, a.Nabavna AS Nabavna, a.Fakturna AS Fakturna,
       a.DogCena AS DogCena, a.MalCena AS MalCena, a.GotCena AS GotCena, a.SpeCena AS SpeCena, a.Proc_Marza AS Proc_Marza,
       IFNULL(a.Aktiven, 'D') AS Aktiven,
       CASE WHEN @PrikHierarhii = 'D' THEN h1.Sifra_KHier END AS Sifra_KHier, CASE WHEN @PrikHierarhii = 'D' THEN h1.Ime_KHier END AS Ime_KHier,
       CASE WHEN @PrikHierarhii = 'D' THEN h2.Ime_KHier END AS Ime_KHier2, CASE WHEN @PrikHierarhii = 'D' THEN h3.Ime_KHier END AS Ime_KHier3
FROM KatArt a
LEFT JOIN KatHier h1 ON h1.Sifra_KHier = a.Sifra_KHier
LEFT JOIN KatHier h2 ON h2.Sifra_KHier = h1.Sifra_KHier_Hier
LEFT JOIN KatHier h3 ON h3.Sifra_KHier = h2.Sifra_KHier_Hier
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr
LEFT JOIN DrgPodel b ON b.Sifra_Drg = a.Sifra_Drg
LEFT JOIN Komint d ON d.Sifra_Kup = a.Kto
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR (IFNULL(@PocnuvaSo, 'N') = 'D'
       AND substr(a.Sifra_Podg, 1, CAST(@KolkuMesta AS INT)) = substr(@Sifra_Podg, 1, CAST(@KolkuMesta AS INT)))
       OR (IFNULL(@PocnuvaSo, 'N') <> 'D' AND a.Sifra_Podg = @Sifra_Podg))
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Tar IS NULL OR a.Sifra_Tar = @Sifra_Tar)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div)
  AND (@Sifra_KHier IS NULL OR a.Sifra_KHier = @Sifra_KHier)
  AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
  AND (@Sezonski IS NULL OR IFNULL(a.Sezonski, 'N') = @Sezonski)
  AND (@Promotiven IS NULL OR IFNULL(a.Promotiven, 'N') = @Promotiven)
  AND (@VoPDA IS NULL OR a.VoPDA = @VoPDA)
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2)
  AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4)
  AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
  AND (@DatDodOd IS NULL OR date(a.Datum_Art_Poc) >= date(@DatDodOd)) AND (@DatDodDo IS NULL OR date(a.Datum_Art_Poc) <= date(@DatDodDo))
  AND (@DatIzmOd IS NULL OR date(a.Datum_Cena) >= date(@DatIzmOd)) AND (@DatIzmDo IS NULL OR date(a.Datum_Cena) <= date(@DatIzmDo))
ORDER BY CASE WHEN @PrikHierarhii = 'D' THEN IFNULL(h3.Sifra_KHier, '') || '/' || IFNULL(h2.Sifra_KHier, '') || '/' || IFNULL(h1.Sifra_KHier, '') END,
         CASE @Podred WHEN 'IME' THEN a.ImeArt WHEN 'BRAND' THEN a.Sifra_Drg WHEN 'GRUPA' THEN p.Sifra_Gr
         WHEN 'PODGRUPA' THEN a.Sifra_Podg WHEN 'ASIFRA' THEN a.Alt_Sifra ELSE a.Sifra_Art END, a.Sifra_Art;
