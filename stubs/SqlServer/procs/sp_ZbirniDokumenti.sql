-- Stand-in for SQL Server: procedure sp_ZbirniDokumenti @OdKade, @Sifra_oe, @Sifra_dok_lista,
-- @datum_od, @datum_do, @podr [, @PoDatVnes, @Sifra_kup, @Broj_Dok_Od, @Broj_Dok_Do, @Sifra_Prev,
-- @Sifra_Podg, @Sifra_Gr, @Dali_Rabat, @FilterRabat, @Dali_AltKolic, @DajSoaCenaOdOE, @DajCenaOdOE],
-- @Greska OUTPUT (MaskDokr.ZemiPoDat, a-matdok "po datum": a new document takes over the items of a
-- unit's documents of the listed types in a period; ObrStorno, MaskZapPrerab13): the items summed
-- per article and price (and discount, with @Dali_Rabat), from the documents' items (Stavr of Dokr)
-- or with @OdKade N from the orders' items (StaNaracki of Naracki), by document date (or entry date
-- with @PoDatVnes D), client, number range, carrier, subgroup and group when given; with the
-- article's name, unit and tax, that unit's current price as MagCena when a unit's price is asked for
-- (its price change saved last, RazlCeni, else KatArt.Cena);
-- ordered by name with @podr I, else by code. @Greska 0.
SELECT u.Sifra_Art AS Sifra_art, k.ImeArt, k.EdMera, k.sifra_tar AS Sifra_Tar, IFNULL(t.ProcOsn, 0) AS ProcOsn,
       SUM(u.Kolic) AS Kolicina, u.DokCena AS Dokcena, u.DokCena AS Cena, MAX(u.DanDokCena) AS DanCena,
       CASE WHEN COALESCE(@DajSoaCenaOdOE, @DajCenaOdOE) IS NOT NULL THEN COALESCE((SELECT r.KrajnaCena FROM RazlCeni r
            WHERE r.Sifra_OE = CAST(COALESCE(@DajSoaCenaOdOE, @DajCenaOdOE) AS INTEGER) AND r.Sifra_Art = u.Sifra_Art
            ORDER BY r.RDokID DESC LIMIT 1), k.Cena) ELSE u.DokCena END AS MagCena,
       SUM(u.Alt_Kolic) AS AltKolicSpec, u.Uces, MAX(u.UcesOsn) AS UcesOsn, MAX(u.UcesKol) AS UcesKol, MAX(u.UcesDod) AS UcesDod
FROM (SELECT s.Sifra_Art, s.Kolic, s.DokCena, s.DanDokCena, IFNULL(s.Alt_Kolic, 0) AS Alt_Kolic,
             CASE WHEN @Dali_Rabat IS NOT NULL THEN IFNULL(s.Uces, 0) ELSE 0 END AS Uces, s.UcesOsn, s.UcesKol, s.UcesDod
      FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
      WHERE IFNULL(@OdKade, 'D') <> 'N'
        AND (@Sifra_oe IS NULL OR d.Sifra_oe = CAST(@Sifra_oe AS INT))
        AND (@Sifra_dok_lista IS NULL OR ',' || replace(@Sifra_dok_lista, ' ', '') || ',' LIKE '%,' || d.Sifra_dok || ',%')
        AND date(CASE WHEN @PoDatVnes = 'D' THEN d.Datum_Vnes ELSE d.Datum_dok END) BETWEEN date(@datum_od) AND date(@datum_do)
        AND (@Sifra_kup IS NULL OR d.Sifra_Kup = @Sifra_kup)
        AND (@Broj_Dok_Od IS NULL OR d.Broj_dok >= CAST(@Broj_Dok_Od AS INT))
        AND (@Broj_Dok_Do IS NULL OR d.Broj_dok <= CAST(@Broj_Dok_Do AS INT))
        AND (@Sifra_Prev IS NULL OR d.Sifra_Prev = @Sifra_Prev)
        AND (@FilterRabat IS NULL OR IFNULL(s.Uces, 0) = @FilterRabat)
      UNION ALL
      SELECT s.Sifra_Art, s.Kolic, s.DokCena, s.DanDokCena, IFNULL(s.Alt_Kolic, 0),
             CASE WHEN @Dali_Rabat IS NOT NULL THEN IFNULL(s.Uces, 0) ELSE 0 END, s.UcesOsn, s.UcesKol, s.UcesDod
      FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID
      WHERE @OdKade = 'N'
        AND (@Sifra_oe IS NULL OR n.Sifra_oe = CAST(@Sifra_oe AS INT))
        AND (@Sifra_dok_lista IS NULL OR ',' || replace(@Sifra_dok_lista, ' ', '') || ',' LIKE '%,' || n.Sifra_nar || ',%')
        AND date(CASE WHEN @PoDatVnes = 'D' THEN n.Datum_Vnes ELSE n.Datum_nar END) BETWEEN date(@datum_od) AND date(@datum_do)
        AND (@Sifra_kup IS NULL OR n.Sifra_Kup = @Sifra_kup)
        AND (@Broj_Dok_Od IS NULL OR n.Broj_nar >= CAST(@Broj_Dok_Od AS INT))
        AND (@Broj_Dok_Do IS NULL OR n.Broj_nar <= CAST(@Broj_Dok_Do AS INT))
        AND (@Sifra_Prev IS NULL OR n.Sifra_Prev = @Sifra_Prev)
        AND (@FilterRabat IS NULL OR IFNULL(s.Uces, 0) = @FilterRabat)) u
JOIN KatArt k ON k.Sifra_Art = u.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.sifra_podg
LEFT JOIN Tarifi t ON t.Sifra_Tar = k.sifra_tar
WHERE (@Sifra_Podg IS NULL OR k.sifra_podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
GROUP BY u.Sifra_Art, k.ImeArt, k.EdMera, k.sifra_tar, t.ProcOsn, k.Cena, u.DokCena, u.Uces
ORDER BY CASE WHEN @podr = 'I' THEN k.ImeArt ELSE u.Sifra_Art END, u.Sifra_Art;
SELECT 0 AS Greska;
