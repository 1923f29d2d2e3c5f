-- Stand-in for SQL Server: procedure sp_STT_Komercijalisti_Brendovi (IzvKomerc.STTPoKomercReg,
-- a-stt_pokomerc; sales to trade by salesman and brand): the outgoing items (Stavr VlIzl I) of unit
-- @Sifra_OE or the units @KoiOE, in the date range, of the checked types @TipDokProd, salesman
-- (the document's Sifra_Pat), article range, client range, group, subgroup and brand; one row a
-- salesman and brand with the quantity, the value and the month's estimate (value / @Denovi working
-- days so far x @VkDenovi working days of the month). Also the client's classes @Pod1..@Pod5
-- (Komint.Kdrugo1..5) and the article hierarchy's start @Sif_KHierLike (KatArt.Sifra_KHier); with
-- @PrikaziSto 'T' ("Prik tezini") the quantity is in kg (KatArt.tezina a piece). @PoArtHier comes
-- with it ('D' with 'T', 'N' with 'K') and chooses nothing more here. Also the article's divisions
-- @Drugo1..5, location @Lokacija, supplier @Kto and brand group @Sifra_ZBrand (DrgPodel.Sifra_drg1),
-- the client's types @Tipkup, towns @Koi_Gradovi, regions @Koi_Regioni and level @Sifra_Nivo, and the
-- salesmen's groups @GrPat (SGrPat); with @KomercKako 'T' the salesman is the client's present one
-- (Komint.Sifra_Pat), otherwise the document's.
SELECT CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS TEXT) AS Sifra_Pat, p.ImePat, a.sifra_drg AS Sifra_Brand, b.Ime AS ImeBrand,
       SUM(s.Kolic * CASE WHEN @PrikaziSto = 'T' THEN IFNULL(a.tezina, 0) ELSE 1 END) AS Kolic, ROUND(SUM(s.Kolic * s.Cena), 2) AS Vrednost,
       ROUND(CASE WHEN IFNULL(@Denovi, 0) > 0 THEN SUM(s.Kolic * s.Cena) * @VkDenovi / @Denovi ELSE SUM(s.Kolic * s.Cena) END, 2) AS Procena
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
LEFT JOIN DrgPodel b ON b.Sifra_Drg = a.sifra_drg LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
LEFT JOIN Patnici p ON CAST(p.Sifra_Pat AS TEXT) = CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS TEXT)
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@TipDokProd IS NULL OR ',' || REPLACE(REPLACE(@TipDokProd, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
  AND (@GrPat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat
       WHERE instr(',' || replace(replace(@GrPat, '''', ''), ' ', '') || ',', ',' || Sif_GrPat || ',') > 0))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
  AND (@Sifra_ZBrand IS NULL OR a.sifra_drg IN (SELECT Sifra_Drg FROM DrgPodel WHERE Sifra_drg1 || '' = @Sifra_ZBrand || ''))
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
  AND (@Lokacija IS NULL OR a.lokacija = @Lokacija) AND (@Kto IS NULL OR a.Kto = @Kto)
  AND (@Tipkup IS NULL OR instr(',' || replace(replace(@Tipkup, '''', ''), ' ', '') || ',', ',' || m.TipKup || ',') > 0)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
  AND (@Sifra_Nivo IS NULL OR m.Sifra_Nivo = @Sifra_Nivo)
  AND (@Pod1 IS NULL OR CAST(m.Kdrugo1 AS INT) = @Pod1) AND (@Pod2 IS NULL OR CAST(m.Kdrugo2 AS INT) = @Pod2)
  AND (@Pod3 IS NULL OR CAST(m.Kdrugo3 AS INT) = @Pod3) AND (@Pod4 IS NULL OR CAST(m.Kdrugo4 AS INT) = @Pod4)
  AND (@Pod5 IS NULL OR CAST(m.Kdrugo5 AS INT) = @Pod5)
  AND (@Sif_KHierLike IS NULL OR a.Sifra_KHier LIKE @Sif_KHierLike || '%')
GROUP BY 1, p.ImePat, a.sifra_drg, b.Ime
ORDER BY 1, a.sifra_drg;
