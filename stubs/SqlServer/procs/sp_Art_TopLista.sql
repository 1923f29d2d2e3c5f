-- Stand-in for SQL Server: procedure sp_Art_TopLista (IzvKomerc.TopListi, the top list of articles:
-- a-toplistavred, a-toprealiz): the articles that went out of the units (document items VlIzl I,
-- returns negative) in the period (@PoKojDatum V: by the date the document was entered), with how
-- many documents, the quantity and the value (price less discount); by article code (with @PocnuvaSo
-- D its first @KolkuMesta characters); @RazbijSostav D counts an article with a bill of material
-- (Sostav) as its materials (its value shared by their quantities). Filtered by unit (@Sifra_OE or the
-- list @KoiOE), articles (range, subgroup, group, supplier @Kto, @Lokacija, brand, divisions
-- @Drugo1..7, article groups @GrArt), clients (range, types @Tipkup, regions, towns, kind
-- @Sifra_Tip, level @Sifra_Nivo, client groups @GrKup, divisions @Pod1..7 each left out instead with
-- its @KFPod D), salesman @Sifra_Pat (the document's, with @KomercKako T the client's present one),
-- point of sale, object, document types @TipDokProd and division @Sifra_Div of the documents; @Kolku
-- keeps the first ones in the order @Podred: S code, A name, 1 documents, 2 quantity, anything else
-- value. Named only: @Komint_Kobj, @SoPodgrupi, @SoBrand, @SoPod4, @PoProdMesta and @PoStilovi
-- (layout groupings of the same rows), @Posrednik, @Sifra_ZBrand and @Sifra_TipC (intermediaries,
-- brand groups and periodic price lists this stand-in does not keep), @ZalihaOdOE, @Asortiman,
-- @KojaCena, @DaliNabavna, @DajNabavki, @PrikNeralizNarac (stock, assortment, price and order
-- columns the report adds, not kept here), @PrethBazaOd and @ParalenliBazi (other databases, none
-- here), @DajFinOdobr (financial approvals, not kept here).
WITH R AS (
    SELECT substr(COALESCE(c.Sifra_Sur, s.Sifra_Art), 1, CASE WHEN @PocnuvaSo = 'D' THEN COALESCE(NULLIF(@KolkuMesta, 0), 20) ELSE 20 END) AS Sifra_Art,
           COALESCE(ks.ImeArt, k.ImeArt) AS ImeArt, COALESCE(ks.EdMera, k.EdMera) AS EdMera, COALESCE(s.DokrID, s.DokID) AS Dok,
           s.Kolic * COALESCE(c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1) AS Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) * COALESCE(c.Ima_Kolic / NULLIF(c.Vkupno, 0), 1) AS Vred
    FROM Stavr s
    LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi g ON g.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
    LEFT JOIN (SELECT c0.Sifra_Art, c0.Sifra_Sur, c0.Ima_Kolic, c0.Za_Kolku,
                      (SELECT SUM(c1.Ima_Kolic) FROM Sostav c1 WHERE c1.Sifra_Art = c0.Sifra_Art) AS Vkupno
               FROM Sostav c0) c ON @RazbijSostav = 'D' AND c.Sifra_Art = s.Sifra_Art
    LEFT JOIN KatArt ks ON ks.Sifra_Art = c.Sifra_Sur
    WHERE s.VlIzl = 'I'
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (@Datum_Od IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) >= date(@Datum_Od))
      AND (@Datum_Do IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR s.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR s.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
      AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
      AND (@Tipkup IS NULL OR instr(',' || replace(replace(@Tipkup, '''', ''), ' ', '') || ',', ',' || m.TipKup || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
      AND (@Sifra_Nivo IS NULL OR m.Sifra_Nivo = @Sifra_Nivo)
      AND (@GrKup IS NULL OR m.Sifra_Kup IN (SELECT Sifra_Kup FROM SGrKupObj WHERE Sif_GrKup = @GrKup))
      AND (@Pod1 IS NULL OR COALESCE(CAST(m.Kdrugo1 AS INT) = @Pod1, 0) = (COALESCE(@KFPod1, '') <> 'D'))
      AND (@Pod2 IS NULL OR COALESCE(CAST(m.Kdrugo2 AS INT) = @Pod2, 0) = (COALESCE(@KFPod2, '') <> 'D'))
      AND (@Pod3 IS NULL OR COALESCE(CAST(m.Kdrugo3 AS INT) = @Pod3, 0) = (COALESCE(@KFPod3, '') <> 'D'))
      AND (@Pod4 IS NULL OR COALESCE(CAST(m.Kdrugo4 AS INT) = @Pod4, 0) = (COALESCE(@KFPod4, '') <> 'D'))
      AND (@Pod5 IS NULL OR COALESCE(CAST(m.Kdrugo5 AS INT) = @Pod5, 0) = (COALESCE(@KFPod5, '') <> 'D'))
      AND (@Pod6 IS NULL OR COALESCE(CAST(m.Kdrugo6 AS INT) = @Pod6, 0) = (COALESCE(@KFPod6, '') <> 'D'))
      AND (@Pod7 IS NULL OR COALESCE(CAST(m.Kdrugo7 AS INT) = @Pod7, 0) = (COALESCE(@KFPod7, '') <> 'D'))
      AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
      AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
      AND (@GrArt IS NULL OR k.Sifra_Art IN (SELECT Sifra_Art FROM SGrArt WHERE Sif_GrArt = @GrArt))
      AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2)
      AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4)
      AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR k.Drugo6 = @Drugo6)
      AND (@Drugo7 IS NULL OR k.Drugo7 = @Drugo7)
      AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
      AND (@Sifra_Mest IS NULL OR d.Sifra_Mest = CAST(@Sifra_Mest AS INT))
      AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = CAST(@Sifra_Obj AS INT))
      AND (@TipDokProd IS NULL OR instr(',' || replace(replace(@TipDokProd, '''', ''), ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
      AND (@Sifra_Div IS NULL OR CAST(d.Sifra_Div AS INT) = CAST(@Sifra_Div AS INT))
)
SELECT Sifra_Art, MIN(ImeArt) AS ImeArt, MIN(EdMera) AS EdMera, COUNT(DISTINCT Dok) AS BrIzlezi, SUM(Kolic) AS Kolic,
       ROUND(SUM(Vred), 2) AS Vrednost
FROM R
GROUP BY Sifra_Art
ORDER BY CASE @Podred WHEN 'S' THEN Sifra_Art WHEN 'A' THEN MIN(ImeArt) END,
         CASE @Podred WHEN '1' THEN -COUNT(DISTINCT Dok) WHEN '2' THEN -SUM(Kolic) ELSE -SUM(Vred) END
LIMIT COALESCE(@Kolku, -1);
