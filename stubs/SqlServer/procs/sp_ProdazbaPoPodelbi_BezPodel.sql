-- Stand-in for SQL Server: procedure sp_ProdazbaPoPodelbi_BezPodel (IzvKomerc.VkrstProd, a-prodart_komint
-- with "Nerasp. redovi" or "Nerasp. koloni": the sales that the crossed report by articles and buyers
-- cannot place). The items that went out (Stavr VlIzl I) from @Datum_Od to @Datum_Do, filtered as
-- sp_ProdazbaPoPodelbi, whose article has no value for the article grouping @PodelArt (@BezPodelArtKup
-- A: per article) or whose buyer has none for the buyer grouping @Podelba (K: per buyer; an item of no
-- buyer is one row of its own), with the quantity, values (with tax, after discount, basic), the
-- difference to the purchase price and the documents. Groupings as in sp_ProdazbaPoPodelbi.
DROP TABLE IF EXISTS temp.VkrsBezPodel;
CREATE TEMP TABLE VkrsBezPodel AS
SELECT s.Sifra_OE AS OE, COALESCE(o.ImeOrg, '') AS ImeOrg, s.Sifra_Dok AS Dok, COALESCE(t.ImeDok, '') AS ImeDok,
       strftime('%m', s.Datum_Dok) AS Mes, COALESCE(m.Sifra_Kup, '') AS Kup, COALESCE(m.ImeKup, '') AS ImeKup,
       COALESCE(m.SMesto, '') AS Grad, COALESCE(m.Sifra_reg, '') AS Reg, COALESCE(m.TipKup, '') AS TipKup,
       COALESCE(m.Sifra_Nivo, '') AS Nivo, COALESCE(m.Sifra_Tip, '') AS TipKom, COALESCE(m.Sifra_VPJ, '') AS VPJ,
       COALESCE(m.Sifra_Pat, '') AS PatT, COALESCE(d.Sifra_Pat, '') AS PatI, COALESCE(d.Sifra_Obj, '') AS Obj,
       COALESCE(m.Kdrugo1, '') AS K1, COALESCE(m.Kdrugo2, '') AS K2, COALESCE(m.Kdrugo3, '') AS K3, COALESCE(m.Kdrugo4, '') AS K4,
       COALESCE(m.Kdrugo5, '') AS K5, COALESCE(m.Kdrugo6, '') AS K6, COALESCE(m.Kdrugo7, '') AS K7,
       s.Sifra_Art AS Art, COALESCE(k.ImeArt, '') AS ImeArt, COALESCE(p.Sifra_Gr, '') AS Gr, COALESCE(g.Ime_Gr, '') AS ImeGr,
       COALESCE(k.Sifra_Podg, '') AS Podg, COALESCE(p.Ime_Podg, '') AS ImePodg, COALESCE(k.Sifra_drg, '') AS Brand,
       COALESCE(b.Ime, '') AS ImeBrand, COALESCE(k.Kto, '') AS Dob, COALESCE(db.ImeKup, '') AS ImeDob,
       COALESCE(k.Sifra_KHier, '') AS KHier, COALESCE(k.Sifra_Div, '') AS Div,
       COALESCE(k.Drugo1, '') AS A1, COALESCE(k.Drugo2, '') AS A2, COALESCE(k.Drugo3, '') AS A3, COALESCE(k.Drugo4, '') AS A4,
       COALESCE(k.Drugo5, '') AS A5, COALESCE(k.Drugo6, '') AS A6, COALESCE(k.Drugo7, '') AS A7,
       s.Sifra_OE || '/' || s.Sifra_Dok || '/' || s.Broj_Dok AS DokKluc, s.Kolic AS Kolic,
       s.Kolic * s.BezDanok AS Osnov, s.Kolic * s.BezDanok * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred,
       s.Kolic * s.BezDanok * (1 - COALESCE(s.Uces, 0) / 100.0) * (1 + COALESCE(s.POsn, 0) / 100.0) AS Krajna,
       s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna, 0) AS Nab, COALESCE(NULLIF(d.Kurs, 0), 1) AS Kurs,
       s.Kolic * COALESCE(k.kolkudrg, 0) AS BrandKol, s.Kolic * COALESCE(k.BTezina, 0) AS Bruto,
       s.Kolic * COALESCE(k.tezina, 0) AS Neto, s.Kolic * COALESCE(k.Volumen, 0) / 100.0 AS Hekto
FROM (SELECT s0.*, COALESCE(NULLIF(s0.DokCena, 0), s0.Cena)
             / CASE WHEN s0.DanDokCena = 'D' THEN 1 + COALESCE(s0.POsn, 0) / 100.0 ELSE 1 END AS BezDanok FROM Stavr s0) s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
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
  AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand);
SELECT CASE WHEN @BezPodelArtKup = 'K' THEN Kup ELSE Art END AS Tip,
       CASE WHEN @BezPodelArtKup = 'K' THEN MIN(ImeKup) ELSE MIN(ImeArt) END AS Ime,
       ROUND(SUM(Kolic), 4) AS Kolicina, ROUND(SUM(Krajna), 2) AS Vr_Krajna, ROUND(SUM(Vred), 2) AS Vr_SoRabat,
       ROUND(SUM(Osnov), 2) AS Vr_Osnov, ROUND(SUM(Vred - Nab), 2) AS Vr_RazlCena, COUNT(DISTINCT DokKluc) AS BrFakturi
FROM VkrsBezPodel
WHERE CASE WHEN @BezPodelArtKup = 'K'
           THEN CASE @Podelba WHEN 'KO' THEN Kup WHEN 'OE' THEN OE WHEN 'ME' THEN Mes WHEN 'TD' THEN Dok WHEN 'GR' THEN Grad WHEN 'RE' THEN Reg
                     WHEN 'TK' THEN TipKup WHEN 'NI' THEN Nivo WHEN 'ST' THEN TipKom WHEN 'VP' THEN VPJ WHEN 'PT' THEN PatT WHEN 'PI' THEN PatI
                     WHEN 'OB' THEN Obj WHEN 'D1' THEN K1 WHEN 'D2' THEN K2 WHEN 'D3' THEN K3 WHEN 'D4' THEN K4 WHEN 'D5' THEN K5
                     WHEN 'D6' THEN K6 WHEN 'D7' THEN K7 ELSE '' END
           ELSE CASE @PodelArt WHEN 'AR' THEN Art WHEN 'GR' THEN Gr WHEN 'PG' THEN Podg WHEN 'BR' THEN Brand WHEN 'KT' THEN Dob WHEN 'ME' THEN Mes
                     WHEN 'KH' THEN KHier WHEN 'H1' THEN KHier WHEN 'DI' THEN Div WHEN 'D1' THEN A1 WHEN 'D2' THEN A2 WHEN 'D3' THEN A3
                     WHEN 'D4' THEN A4 WHEN 'D5' THEN A5 WHEN 'D6' THEN A6 WHEN 'D7' THEN A7 ELSE '' END END = ''
GROUP BY 1
ORDER BY CASE WHEN @Podred = 'A' THEN Ime END, Tip;
