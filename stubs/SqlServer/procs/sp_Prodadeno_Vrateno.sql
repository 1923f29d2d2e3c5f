-- Stand-in for SQL Server: procedure sp_Prodadeno_Vrateno (IzvKomerc.ProdVratSite, sold and
-- returned, a-prodsovrat): per article, what went out of the units in the period (document items
-- VlIzl I) and what came back (the same items with a negative quantity, e.g. the register's
-- returns), with their values and the return's share of the sale. @GrupirajPo groups the rows
-- instead (K buyer, B or Z brand, G group, P subgroup, 4 article division 4; A or none article);
-- filters unit (@Sifra_OE or the list @KoiOE), articles @Sifra_Art_Od..@Sifra_Art_Do, the ticked
-- groups @Grupi and subgroups @Podgrupi, buyers @Sifra_Kup_Od..@Sifra_Kup_Do, their town
-- @Sifra_Grad and type @TipKomint (Komint.Sifra_Tip), the document's salesman in group @GrPat;
-- @VratiNadKg keeps rows whose returns weigh (KatArt.tezina) more than it, @VratiNadKgProc rows whose
-- return share is over it; in the order @Podred (K quantity, V value, both largest first, A name,
-- otherwise code). Named only: @PrikaziPatnik (the "by article" layout choice, same columns).
SELECT CASE @GrupirajPo WHEN 'K' THEN m.Sifra_Kup WHEN 'B' THEN k.Sifra_drg WHEN 'Z' THEN k.Sifra_drg WHEN 'G' THEN g.Sifra_Gr
            WHEN 'P' THEN k.Sifra_Podg WHEN '4' THEN k.Drugo4 ELSE s.Sifra_Art END AS Sifra_Art,
       MIN(CASE @GrupirajPo WHEN 'K' THEN m.ImeKup WHEN 'B' THEN b.Ime WHEN 'Z' THEN b.Ime WHEN 'G' THEN gr.Ime_Gr
            WHEN 'P' THEN g.Ime_Podg WHEN '4' THEN (SELECT d4.Ime_4 FROM Drugo4 d4 WHERE d4.Sifra_4 = k.Drugo4) ELSE k.ImeArt END) AS ImeArt,
       MIN(CASE WHEN COALESCE(@GrupirajPo, 'A') = 'A' THEN k.EdMera ELSE '' END) AS EdMera,
       SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic ELSE 0 END) AS Prodadeno,
       -SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic ELSE 0 END) AS Vrateno,
       ROUND(SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) ELSE 0 END), 2) AS VrednProdadeno,
       -ROUND(SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) ELSE 0 END), 2) AS VrednVrateno,
       ROUND(100.0 * -SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic ELSE 0 END) / NULLIF(SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic ELSE 0 END), 0), 2) AS ProcVrateno
FROM Stavr s
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Grupi gr ON gr.Sifra_Gr = g.Sifra_Gr
LEFT JOIN DrgPodel b ON b.Sifra_Drg = k.Sifra_drg
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(NULLIF(s.Sifra_Kup, ''), d.Sifra_Kup)
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || replace(@KoiOE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Grupi IS NULL OR ',' || replace(@Grupi, ' ', '') || ',' LIKE '%,' || g.Sifra_Gr || ',%')
  AND (@Podgrupi IS NULL OR ',' || replace(@Podgrupi, ' ', '') || ',' LIKE '%,' || k.Sifra_Podg || ',%')
  AND (@Sifra_Grad IS NULL OR trim(m.Sifra_Grad) = trim(@Sifra_Grad)) AND (@TipKomint IS NULL OR trim(m.Sifra_Tip) = trim(@TipKomint))
  AND (@GrPat IS NULL OR CAST(d.Sifra_Pat AS INT) IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat WHERE Sif_GrPat = @GrPat))
GROUP BY 1
HAVING (@VratiNadKg IS NULL OR -SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic * COALESCE(k.tezina, 0) ELSE 0 END) > @VratiNadKg)
   AND (@VratiNadKgProc IS NULL OR 100.0 * -SUM(CASE WHEN s.Kolic < 0 THEN s.Kolic ELSE 0 END) / NULLIF(SUM(CASE WHEN s.Kolic > 0 THEN s.Kolic ELSE 0 END), 0) > @VratiNadKgProc)
ORDER BY CASE @Podred WHEN 'K' THEN -SUM(s.Kolic) WHEN 'V' THEN -SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena)) END,
         CASE WHEN @Podred = 'A' THEN MIN(CASE @GrupirajPo WHEN 'K' THEN m.ImeKup ELSE k.ImeArt END) END, 1;
