-- Stand-in for SQL Server: procedure sp_PreglNaracPotvrdeni (IzvKomerc.PrPotvSledNarac, the order
-- follow-up a-pregl_narac): the stored orders with their items, filtered by order, expected and
-- arrival dates, unit, order type, client (@Dobavuvac), articles, subgroup, veterinary number
-- (@Vet_Br D with, N without) and status (@Realizirani: invoiced F or closed Z, @Otkazani:
-- cancelled X, @Nerealizirani: the others). @GroupZaGrid 'D' gives one row an order, without items;
-- @Podred sorts by code S, name A or date D.
SELECT n.Sifra_oe, n.Sifra_nar, t.ImeNar, n.Broj_nar, n.Datum_nar, n.Dat_Ocek, n.Dat_Pristig, n.Sifra_Kup, k.ImeKup,
       COALESCE(NULLIF(n.Stat_Nar, ''), 'N') AS Stat_Nar,
       CASE WHEN @GroupZaGrid = 'D' THEN NULL ELSE s.RBr END AS RBr,
       CASE WHEN @GroupZaGrid = 'D' THEN NULL ELSE s.Sifra_Art END AS Sifra_Art,
       CASE WHEN @GroupZaGrid = 'D' THEN NULL ELSE COALESCE(NULLIF(s.ImeMat, ''), a.ImeArt) END AS ImeArt,
       CASE WHEN @GroupZaGrid = 'D' THEN NULL ELSE COALESCE(NULLIF(s.EdMera, ''), a.EdMera) END AS EdMera,
       SUM(s.Kolic) AS Kolic,
       CASE WHEN @GroupZaGrid = 'D' THEN NULL ELSE s.DokCena END AS DokCena,
       ROUND(SUM(s.Kolic * s.DokCena * (1 - COALESCE(s.Uces, 0) / 100.0)), 2) AS Iznos
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
WHERE (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE)
  AND (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
  AND (@Dobavuvac IS NULL OR n.Sifra_Kup = @Dobavuvac)
  AND (@Datum_Nar_Od IS NULL OR date(n.Datum_nar) >= date(@Datum_Nar_Od))
  AND (@Datum_Nar_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Nar_Do))
  AND (@Dat_Ocek_Od IS NULL OR date(n.Dat_Ocek) >= date(@Dat_Ocek_Od))
  AND (@Dat_Ocek_Do IS NULL OR date(n.Dat_Ocek) <= date(@Dat_Ocek_Do))
  AND (@Dat_Pristig_Od IS NULL OR date(n.Dat_Pristig) >= date(@Dat_Pristig_Od))
  AND (@Dat_Pristig_Do IS NULL OR date(n.Dat_Pristig) <= date(@Dat_Pristig_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (COALESCE(@Vet_Br, 'S') NOT IN ('D', 'N') OR (@Vet_Br = 'D') = (COALESCE(n.Vet_Broj, '') <> ''))
  AND CASE WHEN n.Stat_Nar IN ('F', 'Z') THEN @Realizirani WHEN n.Stat_Nar = 'X' THEN @Otkazani ELSE @Nerealizirani END <> 'N'
GROUP BY n.NarID, CASE WHEN @GroupZaGrid = 'D' THEN 0 ELSE s.StaNarID END
ORDER BY n.Sifra_oe, n.Sifra_nar,
  CASE @Podred WHEN 'A' THEN k.ImeKup WHEN 'D' THEN n.Datum_nar END, n.Broj_nar, MIN(s.RBr);
