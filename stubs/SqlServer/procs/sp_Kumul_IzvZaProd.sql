-- Stand-in for SQL Server: procedure sp_Kumul_IzvZaProd (IzvKomerc.KumulProd, a-kumul_prod): the
-- day's and the cumulative sales: by article code (with @PocnuvaSo D its first @KolkuMesta
-- characters), what went out of the units (document items VlIzl I, of document type @TipDokProd if
-- given) on @Datum_Do (@Mesecno_Dnevno M: in its month) and from @Datum_Od to @Datum_Do, quantity and
-- value; the totals of both values set @DenKrVrednost and @KumKrVrednost. Filtered by unit (@Sifra_OE
-- or the list @KoiOE), articles (range, group, subgroup, brand, @Lokacija, divisions @Drugo1..5),
-- buyers (range, object @Sifra_Obj, cities @Koi_Gradovi, regions @Koi_Regioni, @Tipkup, @Sifra_Tip,
-- divisions @Pod1..5), the document's point of sale @Sifra_Mest and salesman @Sifra_Pat (@KomercKako
-- T: the buyer's present salesman, otherwise the document's); @RazbijSostav D counts an article with
-- a bill of material (Sostav) as its materials (its value shared by their quantities); the net
-- approvals (StaDokrOdobr) of the document type @TipDok_KnOdobr are deducted; in the order @Podred (A
-- name, otherwise code). @PoKojDatum is always D (the document date) from this screen.
WITH Izl AS (
    SELECT substr(COALESCE(c.Sifra_Sur, s.Sifra_Art), 1, CASE WHEN @PocnuvaSo = 'D' THEN COALESCE(NULLIF(@KolkuMesta, 0), 20) ELSE 20 END) AS Sifra,
           COALESCE(ks.ImeArt, k.ImeArt) AS ImeArt, s.Kolic * COALESCE(c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1) AS Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) * COALESCE(c.Ima_Kolic / NULLIF(c.Vkupno, 0), 1)
               / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS Vred,
           CASE WHEN @Mesecno_Dnevno = 'M' THEN strftime('%Y-%m', s.Datum_Dok) = strftime('%Y-%m', @Datum_Do)
                ELSE date(s.Datum_Dok) = date(@Datum_Do) END AS DenDa
    FROM Stavr s
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
    LEFT JOIN (SELECT c0.Sifra_Art, c0.Sifra_Sur, c0.Ima_Kolic, c0.Za_Kolku,
                      (SELECT SUM(c1.Ima_Kolic) FROM Sostav c1 WHERE c1.Sifra_Art = c0.Sifra_Art) AS Vkupno
               FROM Sostav c0) c ON @RazbijSostav = 'D' AND c.Sifra_Art = s.Sifra_Art
    LEFT JOIN KatArt ks ON ks.Sifra_Art = c.Sifra_Sur
    WHERE s.VlIzl = 'I'
      AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand) AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
      AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
      AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5)
      AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = CAST(@Sifra_Obj AS INT)) AND (@Sifra_Mest IS NULL OR d.Sifra_Mest = CAST(@Sifra_Mest AS INT))
      AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) = CAST(@Sifra_Pat AS INT))
      AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
      AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
      AND (@Tipkup IS NULL OR m.TipKup = @Tipkup) AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
      AND (@Pod1 IS NULL OR CAST(m.Kdrugo1 AS INT) = @Pod1) AND (@Pod2 IS NULL OR CAST(m.Kdrugo2 AS INT) = @Pod2)
      AND (@Pod3 IS NULL OR CAST(m.Kdrugo3 AS INT) = @Pod3) AND (@Pod4 IS NULL OR CAST(m.Kdrugo4 AS INT) = @Pod4)
      AND (@Pod5 IS NULL OR CAST(m.Kdrugo5 AS INT) = @Pod5)

    UNION ALL
    SELECT substr(o.Sifra_Art, 1, CASE WHEN @PocnuvaSo = 'D' THEN COALESCE(NULLIF(@KolkuMesta, 0), 20) ELSE 20 END), k.ImeArt, 0, -o.OdobrNeto,
           CASE WHEN @Mesecno_Dnevno = 'M' THEN strftime('%Y-%m', d.Datum_dok) = strftime('%Y-%m', @Datum_Do)
                ELSE date(d.Datum_dok) = date(@Datum_Do) END
    FROM StaDokrOdobr o
    JOIN Dokr d ON d.Sifra_oe = o.Sifra_Oe AND d.Sifra_dok = o.Sifra_Dok AND d.Broj_dok = o.Broj_Dok
    JOIN KatArt k ON k.Sifra_Art = o.Sifra_Art
    WHERE o.Sifra_Dok = @TipDok_KnOdobr
      AND (@Sifra_OE IS NULL OR o.Sifra_Oe = @Sifra_OE)
      AND (@KoiOE IS NULL OR instr(',' || replace(replace(@KoiOE, '''', ''), ' ', '') || ',', ',' || o.Sifra_Oe || ',') > 0)
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR o.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR o.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
)
SELECT Sifra, MIN(ImeArt) AS Ime,
       SUM(CASE WHEN DenDa THEN Kolic ELSE 0 END) AS DenKolic, ROUND(SUM(CASE WHEN DenDa THEN Vred ELSE 0 END), 2) AS DenVrednost,
       SUM(Kolic) AS KumKolic, ROUND(SUM(Vred), 2) AS KumVrednost,
       (SELECT ROUND(SUM(CASE WHEN DenDa THEN Vred ELSE 0 END), 2) FROM Izl) AS DenKrVrednost,
       (SELECT ROUND(SUM(Vred), 2) FROM Izl) AS KumKrVrednost
FROM Izl
GROUP BY Sifra
ORDER BY CASE WHEN @Podred = 'A' THEN Ime END, Sifra;
