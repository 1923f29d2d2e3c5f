-- Stand-in for SQL Server: procedure sp_Brand_TopPoMes (IzvKomerc.BrandTopPoMes: a-brand_pomes,
-- a-top_pod2): what went out of the units (document items VlIzl I, of document type @TipDokProd if
-- given) from @Datum_Od to @Datum_Do (@PoKojDatum V: by the date the document was entered), month by
-- month (M01 .. M12) with the total quantity and value, by @PoZbirenBrand: B or Z brand
-- (KatArt.Sifra_drg), G group, P subgroup, A article, M town, K buyer, O buyer's object, 4 article
-- division 4, H article category (KatHier). The months and the quantity are in the unit of
-- @SoBKolic_Tez: K pieces, T kg (KatArt tezina a piece), otherwise brand units (kolkudrg a piece).
-- Filtered by unit (@Sifra_OE or the list @KoiOE), articles (range, brands, supplier @Kto, group,
-- subgroup, @Lokacija, divisions @Drugo1..7, article groups @GrArt), buyers (range, object
-- @Sifra_Obj, towns @Sifra_Grad, regions @Koi_Regioni, @Tipkup, @Sifra_Tip, divisions @Pod1..7, each
-- left out instead with its @KFPod D, client groups @GrKup) and salesman @Sifra_Pat or salesmen's
-- group @GrPat (the buyer's present salesman with @PatOdKomintPat D or @KomercKako T, otherwise the
-- document's); @RazbijSostav D counts an article with a bill of material (Sostav) as its materials
-- (its value shared by their quantities). In the order @Podred (A name, otherwise code), the first
-- @Kolku. Named only: @PoDenNed (W/D pick a weekly or daily layout, which reads the same rows),
-- @PoPat_GrPat, @PrikArt and @Komint_Kobj (layout choices), @PrethBazaOd and @ParalenliBazi (other
-- databases, none here), @DajFinOdobr (financial approvals, which this stand-in does not keep).
WITH R AS (
    SELECT CASE @PoZbirenBrand WHEN 'G' THEN p.Sifra_Gr WHEN 'P' THEN k.Sifra_Podg WHEN 'A' THEN COALESCE(c.Sifra_Sur, k.Sifra_Art)
                WHEN 'M' THEN m.Sifra_Grad WHEN 'K' THEN m.Sifra_Kup WHEN 'O' THEN m.Sifra_Kup || '/' || d.Sifra_Obj
                WHEN '4' THEN k.Drugo4 WHEN 'H' THEN k.Sifra_KHier ELSE k.Sifra_drg END AS Sifra,
           COALESCE(CASE @PoZbirenBrand WHEN 'G' THEN g.Ime_Gr WHEN 'P' THEN p.Ime_Podg WHEN 'A' THEN COALESCE(ks.ImeArt, k.ImeArt)
                WHEN 'M' THEN gr.ImeGrad WHEN 'K' THEN m.ImeKup WHEN 'O' THEN (SELECT o.ImeObj FROM KObj o WHERE o.Sifra_Kup = m.Sifra_Kup AND o.Sifra_Obj = d.Sifra_Obj)
                WHEN '4' THEN (SELECT d4.Ime_4 FROM Drugo4 d4 WHERE d4.Sifra_4 = k.Drugo4)
                WHEN 'H' THEN (SELECT h.Ime_KHier FROM KatHier h WHERE h.Sifra_KHier = k.Sifra_KHier) ELSE b.Ime END, '') AS Ime,
           strftime('%m', CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) AS Mes,
           s.Kolic * COALESCE(c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1)
               * CASE @SoBKolic_Tez WHEN 'K' THEN 1 WHEN 'T' THEN IFNULL(COALESCE(ks.tezina, k.tezina), 0) ELSE IFNULL(COALESCE(ks.kolkudrg, k.kolkudrg), 0) END AS Kol,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) * COALESCE(c.Ima_Kolic / NULLIF(c.Vkupno, 0), 1)
               / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS Vred
    FROM Stavr s
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr
    LEFT JOIN DrgPodel b ON b.Sifra_Drg = k.Sifra_drg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
    LEFT JOIN Grad gr ON gr.Sifra_Grad = m.Sifra_Grad
    LEFT JOIN (SELECT c0.Sifra_Art, c0.Sifra_Sur, c0.Ima_Kolic, c0.Za_Kolku,
                      (SELECT SUM(c1.Ima_Kolic) FROM Sostav c1 WHERE c1.Sifra_Art = c0.Sifra_Art) AS Vkupno
               FROM Sostav c0) c ON @RazbijSostav = 'D' AND c.Sifra_Art = s.Sifra_Art
    LEFT JOIN KatArt ks ON ks.Sifra_Art = c.Sifra_Sur
    WHERE s.VlIzl = 'I'
      AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
      AND (@Datum_Od IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) >= date(@Datum_Od))
      AND (@Datum_Do IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Brand_Od IS NULL OR k.Sifra_drg >= @Sifra_Brand_Od) AND (@Sifra_Brand_Do IS NULL OR k.Sifra_drg <= @Sifra_Brand_Do)
      AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
      AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
      AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR k.Drugo6 = @Drugo6)
      AND (@Drugo7 IS NULL OR k.Drugo7 = @Drugo7)
      AND (@GrArt IS NULL OR k.Sifra_Art IN (SELECT Sifra_Art FROM SGrArt WHERE Sif_GrArt = @GrArt))
      AND (@GrKup IS NULL OR m.Sifra_Kup IN (SELECT Sifra_Kup FROM SGrKupObj WHERE Sif_GrKup = @GrKup))
      AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = CAST(@Sifra_Obj AS INT))
      AND (@Sifra_Grad IS NULL OR instr(',' || replace(replace(@Sifra_Grad, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
      AND (COALESCE(@Tipkup, '') = '' OR m.TipKup = @Tipkup) AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
      AND (@Pod1 IS NULL OR COALESCE(CAST(m.Kdrugo1 AS INT) = @Pod1, 0) = (COALESCE(@KFPod1, '') <> 'D'))
      AND (@Pod2 IS NULL OR COALESCE(CAST(m.Kdrugo2 AS INT) = @Pod2, 0) = (COALESCE(@KFPod2, '') <> 'D'))
      AND (@Pod3 IS NULL OR COALESCE(CAST(m.Kdrugo3 AS INT) = @Pod3, 0) = (COALESCE(@KFPod3, '') <> 'D'))
      AND (@Pod4 IS NULL OR COALESCE(CAST(m.Kdrugo4 AS INT) = @Pod4, 0) = (COALESCE(@KFPod4, '') <> 'D'))
      AND (@Pod5 IS NULL OR COALESCE(CAST(m.Kdrugo5 AS INT) = @Pod5, 0) = (COALESCE(@KFPod5, '') <> 'D'))
      AND (@Pod6 IS NULL OR COALESCE(CAST(m.Kdrugo6 AS INT) = @Pod6, 0) = (COALESCE(@KFPod6, '') <> 'D'))
      AND (@Pod7 IS NULL OR COALESCE(CAST(m.Kdrugo7 AS INT) = @Pod7, 0) = (COALESCE(@KFPod7, '') <> 'D'))
      AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @PatOdKomintPat = 'D' OR @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
      AND (@GrPat IS NULL OR CAST(CASE WHEN @PatOdKomintPat = 'D' OR @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT)
                             IN (SELECT CAST(Sifra_Pat AS INT) FROM SGrPat WHERE Sif_GrPat = @GrPat))
)
SELECT * FROM (
SELECT Sifra, MIN(Ime) AS Ime,
       ROUND(SUM(CASE Mes WHEN '01' THEN Kol ELSE 0 END), 2) AS M01,
       ROUND(SUM(CASE Mes WHEN '02' THEN Kol ELSE 0 END), 2) AS M02,
       ROUND(SUM(CASE Mes WHEN '03' THEN Kol ELSE 0 END), 2) AS M03,
       ROUND(SUM(CASE Mes WHEN '04' THEN Kol ELSE 0 END), 2) AS M04,
       ROUND(SUM(CASE Mes WHEN '05' THEN Kol ELSE 0 END), 2) AS M05,
       ROUND(SUM(CASE Mes WHEN '06' THEN Kol ELSE 0 END), 2) AS M06,
       ROUND(SUM(CASE Mes WHEN '07' THEN Kol ELSE 0 END), 2) AS M07,
       ROUND(SUM(CASE Mes WHEN '08' THEN Kol ELSE 0 END), 2) AS M08,
       ROUND(SUM(CASE Mes WHEN '09' THEN Kol ELSE 0 END), 2) AS M09,
       ROUND(SUM(CASE Mes WHEN '10' THEN Kol ELSE 0 END), 2) AS M10,
       ROUND(SUM(CASE Mes WHEN '11' THEN Kol ELSE 0 END), 2) AS M11,
       ROUND(SUM(CASE Mes WHEN '12' THEN Kol ELSE 0 END), 2) AS M12,
       ROUND(SUM(Kol), 2) AS Kolic, ROUND(SUM(Vred), 2) AS Vrednost
FROM R
GROUP BY Sifra)
ORDER BY CASE WHEN @Podred = 'A' THEN Ime END, Sifra
LIMIT COALESCE(@Kolku, -1);
