-- Stand-in for SQL Server: procedure sp_ProdazbaPoPodelbi (IzvKomerc.VkrstProd, a-prodart_komint):
-- the buyers of the articles. The items that went out (Stavr VlIzl I) from @Datum_Od to @Datum_Do
-- summed per article grouping @PodelArt in rows (AR article, GR group, PG subgroup, BR brand, KT
-- supplier, ME month, KH and H1 category, DI division, D1..D7 the article's divisions) and buyer grouping
-- @Podelba in columns (KO buyer, OE unit, ME month, TD document type, GR city, D1..D7 ... as in
-- sp_ProdPoPodelbaNaKup), with the same values; @BrKoloni the number of columns. Filtered as
-- sp_ProdPoPodelbaNaKup (the buyer's towns, regions, client type, point-of-sale kind and divisions
-- @Pod1..@Pod7 with @KFPod1..7, the documents' salesmen @KoiPat, the article's location @Lokacija,
-- division and @APod1..@APod7, @PocnuvaSo among them); @NeraspredArt N leaves out the rows of no
-- article grouping. @RazbijSostav D counts an article with a bill of material (Sostav) as its
-- materials (its value shared by their quantities). Named only: @PoRegGrPat (sent only with the
-- active buyers' count, sp_BrojnostPoPodelbaNaKup, never here).
DROP TABLE IF EXISTS temp.VkrsStavki;
CREATE TEMP TABLE VkrsStavki AS
SELECT s.Sifra_OE AS OE, COALESCE(o.ImeOrg, '') AS ImeOrg, s.Sifra_Dok AS Dok, COALESCE(t.ImeDok, '') AS ImeDok,
       strftime('%m', s.Datum_Dok) AS Mes, COALESCE(m.Sifra_Kup, '') AS Kup, COALESCE(m.ImeKup, '') AS ImeKup,
       COALESCE(m.SMesto, '') AS Grad, COALESCE(m.Sifra_reg, '') AS Reg, COALESCE(m.TipKup, '') AS TipKup,
       COALESCE(m.Sifra_Nivo, '') AS Nivo, COALESCE(m.Sifra_Tip, '') AS TipKom, COALESCE(m.Sifra_VPJ, '') AS VPJ,
       COALESCE(m.Sifra_Pat, '') AS PatT, COALESCE(d.Sifra_Pat, '') AS PatI, COALESCE(d.Sifra_Obj, '') AS Obj,
       COALESCE(m.Kdrugo1, '') AS K1, COALESCE(m.Kdrugo2, '') AS K2, COALESCE(m.Kdrugo3, '') AS K3, COALESCE(m.Kdrugo4, '') AS K4,
       COALESCE(m.Kdrugo5, '') AS K5, COALESCE(m.Kdrugo6, '') AS K6, COALESCE(m.Kdrugo7, '') AS K7,
       k.Sifra_Art AS Art, COALESCE(k.ImeArt, '') AS ImeArt, COALESCE(p.Sifra_Gr, '') AS Gr, COALESCE(g.Ime_Gr, '') AS ImeGr,
       COALESCE(k.Sifra_Podg, '') AS Podg, COALESCE(p.Ime_Podg, '') AS ImePodg, COALESCE(k.Sifra_drg, '') AS Brand,
       COALESCE(b.Ime, '') AS ImeBrand, COALESCE(k.Kto, '') AS Dob, COALESCE(db.ImeKup, '') AS ImeDob,
       COALESCE(k.Sifra_KHier, '') AS KHier, COALESCE(k.Sifra_Div, '') AS Div,
       COALESCE(k.Drugo1, '') AS A1, COALESCE(k.Drugo2, '') AS A2, COALESCE(k.Drugo3, '') AS A3, COALESCE(k.Drugo4, '') AS A4,
       COALESCE(k.Drugo5, '') AS A5, COALESCE(k.Drugo6, '') AS A6, COALESCE(k.Drugo7, '') AS A7,
       s.Sifra_OE || '/' || s.Sifra_Dok || '/' || s.Broj_Dok AS DokKluc, s.Kolic * s.Kk AS Kolic,
       s.Kolic * s.Kv * s.BezDanok AS Osnov, s.Kolic * s.Kv * s.BezDanok * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred,
       s.Kolic * s.Kv * s.BezDanok * (1 - COALESCE(s.Uces, 0) / 100.0) * (1 + COALESCE(s.POsn, 0) / 100.0) AS Krajna,
       s.Kolic * s.Kv * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna, 0) AS Nab, COALESCE(NULLIF(d.Kurs, 0), 1) AS Kurs,
       s.Kolic * s.Kk * COALESCE(k.kolkudrg, 0) AS BrandKol, s.Kolic * s.Kk * COALESCE(k.BTezina, 0) AS Bruto,
       s.Kolic * s.Kk * COALESCE(k.tezina, 0) AS Neto, s.Kolic * s.Kk * COALESCE(k.Volumen, 0) / 100.0 AS Hekto
FROM (SELECT s0.*, COALESCE(NULLIF(s0.DokCena, 0), s0.Cena)
             / CASE WHEN s0.DanDokCena = 'D' THEN 1 + COALESCE(s0.POsn, 0) / 100.0 ELSE 1 END AS BezDanok,
             c.Sifra_Sur, COALESCE(c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1) AS Kk, COALESCE(c.Ima_Kolic / NULLIF(c.Vkupno, 0), 1) AS Kv
      FROM Stavr s0
      LEFT JOIN (SELECT c0.Sifra_Art, c0.Sifra_Sur, c0.Ima_Kolic, c0.Za_Kolku,
                        (SELECT SUM(c1.Ima_Kolic) FROM Sostav c1 WHERE c1.Sifra_Art = c0.Sifra_Art) AS Vkupno
                 FROM Sostav c0) c ON @RazbijSostav = 'D' AND c.Sifra_Art = s0.Sifra_Art) s
JOIN KatArt k ON k.Sifra_Art = COALESCE(s.Sifra_Sur, s.Sifra_Art)
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Grupi g ON g.Sifra_Gr = p.Sifra_Gr
LEFT JOIN DrgPodel b ON b.Sifra_Drg = k.Sifra_drg
LEFT JOIN Komint db ON db.Sifra_Kup = k.Kto
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(NULLIF(s.Sifra_Kup, ''), d.Sifra_Kup)
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN TipDok t ON t.Sifra_dok = CAST(s.Sifra_Dok AS INT)
WHERE s.VlIzl = 'I'
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@KoiOE IS NULL OR instr(',' || replace(@KoiOE, ' ', '') || ',', ',' || s.Sifra_OE || ',') > 0)
  AND (@TipDokProd IS NULL OR instr(',' || replace(@TipDokProd, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
  AND (@Datum_Od IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) >= date(@Datum_Od))
  AND (@Datum_Do IS NULL OR date(CASE WHEN @PoKojDatum = 'V' THEN d.Datum_Vnes ELSE s.Datum_Dok END) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR m.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR m.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@TipKup IS NULL OR instr(',' || replace(replace(@TipKup, '''', ''), ' ', '') || ',', ',' || m.TipKup || ',') > 0)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR (COALESCE(@PocnuvaSo, 'N') <> 'D' AND k.Sifra_Podg = @Sifra_Podg)
       OR (COALESCE(@PocnuvaSo, 'N') = 'D' AND substr(k.Sifra_Podg, 1, COALESCE(CAST(@KolkuMesta AS INT), length(@Sifra_Podg)))
                                             = substr(@Sifra_Podg, 1, COALESCE(CAST(@KolkuMesta AS INT), length(@Sifra_Podg)))))
  AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
  AND (@KoiPat IS NULL OR instr(',' || replace(replace(@KoiPat, '''', ''), ' ', '') || ',', ',' || CAST(d.Sifra_Pat AS INT) || ',') > 0)
  AND (@Sifra_Tip IS NULL OR CAST(m.Sifra_Tip AS INT) = CAST(@Sifra_Tip AS INT))
  AND (@Sifra_VPJ IS NULL OR CAST(m.Sifra_VPJ AS INT) = CAST(@Sifra_VPJ AS INT))
  AND (@Sifra_Div IS NULL OR CAST(k.Sifra_Div AS INT) = CAST(@Sifra_Div AS INT))
  AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
  AND (COALESCE(@NeraspredKom, 'D') <> 'N' OR m.Sifra_Kup IS NOT NULL)
  AND (@Pod1 IS NULL OR COALESCE(CAST(m.Kdrugo1 AS INT) = CAST(@Pod1 AS INT), 0) = (COALESCE(@KFPod1, '') <> 'D'))
  AND (@Pod2 IS NULL OR COALESCE(CAST(m.Kdrugo2 AS INT) = CAST(@Pod2 AS INT), 0) = (COALESCE(@KFPod2, '') <> 'D'))
  AND (@Pod3 IS NULL OR COALESCE(CAST(m.Kdrugo3 AS INT) = CAST(@Pod3 AS INT), 0) = (COALESCE(@KFPod3, '') <> 'D'))
  AND (@Pod4 IS NULL OR COALESCE(CAST(m.Kdrugo4 AS INT) = CAST(@Pod4 AS INT), 0) = (COALESCE(@KFPod4, '') <> 'D'))
  AND (@Pod5 IS NULL OR COALESCE(CAST(m.Kdrugo5 AS INT) = CAST(@Pod5 AS INT), 0) = (COALESCE(@KFPod5, '') <> 'D'))
  AND (@Pod6 IS NULL OR COALESCE(CAST(m.Kdrugo6 AS INT) = CAST(@Pod6 AS INT), 0) = (COALESCE(@KFPod6, '') <> 'D'))
  AND (@Pod7 IS NULL OR COALESCE(CAST(m.Kdrugo7 AS INT) = CAST(@Pod7 AS INT), 0) = (COALESCE(@KFPod7, '') <> 'D'))
  AND (@APod1 IS NULL OR CAST(k.Drugo1 AS INT) = CAST(@APod1 AS INT)) AND (@APod2 IS NULL OR CAST(k.Drugo2 AS INT) = CAST(@APod2 AS INT))
  AND (@APod3 IS NULL OR CAST(k.Drugo3 AS INT) = CAST(@APod3 AS INT)) AND (@APod4 IS NULL OR CAST(k.Drugo4 AS INT) = CAST(@APod4 AS INT))
  AND (@APod5 IS NULL OR CAST(k.Drugo5 AS INT) = CAST(@APod5 AS INT)) AND (@APod6 IS NULL OR CAST(k.Drugo6 AS INT) = CAST(@APod6 AS INT))
  AND (@APod7 IS NULL OR CAST(k.Drugo7 AS INT) = CAST(@APod7 AS INT));
DROP TABLE IF EXISTS temp.VkrsRedovi;
CREATE TEMP TABLE VkrsRedovi AS
SELECT Tip, Ime, SifraPodel, ImePodel, ROUND(SUM(Kolic), 4) AS Kolicina, ROUND(SUM(Krajna), 2) AS Vr_Krajna,
       ROUND(SUM(Vred), 2) AS Vr_SoRabat, ROUND(SUM(Osnov), 2) AS Vr_Osnov, ROUND(SUM(Vred - Nab), 2) AS Vr_RazlCena,
       COUNT(DISTINCT DokKluc) AS BrFakturi, COUNT(DISTINCT NULLIF(Kup, '')) AS Brojnost, ROUND(SUM(BrandKol), 4) AS BrandKolic,
       ROUND(SUM(Bruto), 4) AS BrutoTezina, ROUND(SUM(Neto), 4) AS NetoTezina, ROUND(SUM(Hekto), 4) AS Hektolitri,
       ROUND(SUM(Vred / Kurs), 2) AS Vr_NPS
FROM (SELECT CASE @PodelArt WHEN 'AR' THEN ImeArt WHEN 'GR' THEN ImeGr WHEN 'PG' THEN ImePodg WHEN 'BR' THEN ImeBrand WHEN 'KT' THEN ImeDob
                  WHEN 'H1' THEN (SELECT Ime_KHier FROM KatHier WHERE Sifra_KHier = KHier) ELSE Tip END AS Ime,
             CASE @Podelba WHEN 'KO' THEN ImeKup WHEN 'OE' THEN ImeOrg WHEN 'TD' THEN ImeDok ELSE SifraPodel END AS ImePodel, y.*
      FROM (SELECT CASE @PodelArt WHEN 'AR' THEN Art WHEN 'GR' THEN Gr WHEN 'PG' THEN Podg WHEN 'BR' THEN Brand WHEN 'KT' THEN Dob WHEN 'ME' THEN Mes WHEN 'KH' THEN KHier WHEN 'H1' THEN KHier
                       WHEN 'DI' THEN Div WHEN 'D1' THEN A1 WHEN 'D2' THEN A2 WHEN 'D3' THEN A3 WHEN 'D4' THEN A4 WHEN 'D5' THEN A5 WHEN 'D6' THEN A6
                       WHEN 'D7' THEN A7 END AS Tip,
                   CASE @Podelba WHEN 'KO' THEN Kup WHEN 'OE' THEN OE WHEN 'ME' THEN Mes WHEN 'TD' THEN Dok WHEN 'GR' THEN Grad WHEN 'RE' THEN Reg WHEN 'TK' THEN TipKup
                       WHEN 'NI' THEN Nivo WHEN 'ST' THEN TipKom WHEN 'VP' THEN VPJ WHEN 'PT' THEN PatT WHEN 'PI' THEN PatI WHEN 'OB' THEN Obj WHEN 'D1' THEN K1
                       WHEN 'D2' THEN K2 WHEN 'D3' THEN K3 WHEN 'D4' THEN K4 WHEN 'D5' THEN K5 WHEN 'D6' THEN K6 WHEN 'D7' THEN K7 END AS SifraPodel, x.*
            FROM VkrsStavki x) y)
WHERE COALESCE(@NeraspredArt, 'D') <> 'N' OR Tip <> ''
GROUP BY Tip, SifraPodel;
SELECT * FROM VkrsRedovi ORDER BY CASE WHEN @Podred = 'A' THEN Ime ELSE Tip END, SifraPodel;
SELECT COUNT(DISTINCT SifraPodel) AS BrKoloni FROM VkrsRedovi;
