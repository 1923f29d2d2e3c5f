-- Stand-in for SQL Server: procedure sp_Odobrenie_Analitika_Art (IzvMater.AAnalOdobr,
-- a-anal-odobr-art): the lines of the approvals per document (StaDokrOdobr with their header in Dokr)
-- by type, unit (@Sifra_OE or the list @KoiOE), unit group, date range, client, in/out (@VlIzl),
-- article range, group, subgroup, brand and the checked types @TipDokProd; the client's object
-- @Sifra_Obj, region @Sifra_Reg, checked cities, regions and types, divisions @KDrugo1..7, the
-- salesman @Sifra_Pat (the document's, or with @KomercKako 'T' the client's), the articles' marks
-- @Drugo1..7 and supplier @Kto. @Zbirno: none, one row
-- a line; D one row a document; A one row an article; K one row a client; O a client and article.
SELECT CASE WHEN IFNULL(@Zbirno, '') IN ('', 'D') THEN s.Sifra_Oe END AS Sifra_OE,
       CASE WHEN IFNULL(@Zbirno, '') IN ('', 'D') THEN s.Sifra_Dok END AS Sifra_Dok,
       CASE WHEN IFNULL(@Zbirno, '') IN ('', 'D') THEN s.Broj_Dok END AS Broj_Dok,
       CASE WHEN IFNULL(@Zbirno, '') IN ('', 'D') THEN date(d.Datum_dok) END AS Datum_Dok,
       CASE WHEN IFNULL(@Zbirno, '') <> 'A' THEN d.Sifra_Kup END AS Sifra_Kup,
       CASE WHEN IFNULL(@Zbirno, '') <> 'A' THEN k.ImeKup END AS ImeKup,
       CASE WHEN IFNULL(@Zbirno, '') IN ('', 'A', 'O') THEN s.Sifra_Art END AS Sifra_Art,
       CASE WHEN IFNULL(@Zbirno, '') IN ('', 'A', 'O') THEN a.imeart END AS ImeArt,
       SUM(s.Kolic) AS Kolic, SUM(s.OdobrNeto) AS OdobrNeto, SUM(s.OdobrBruto - s.OdobrNeto) AS Danok, SUM(s.OdobrBruto) AS OdobrBruto
FROM StaDokrOdobr s JOIN Dokr d ON d.Sifra_oe = s.Sifra_Oe AND d.Sifra_dok = s.Sifra_Dok AND d.Broj_dok = s.Broj_Dok
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@Sifra_Dok IS NULL OR s.Sifra_Dok = @Sifra_Dok)
  AND (@Sifra_OE IS NULL OR s.Sifra_Oe = @Sifra_OE)
  AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Oe || ',%')
  AND (@TipDokProd IS NULL OR ',' || REPLACE(REPLACE(@TipDokProd, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
  AND (@Sif_GrOrg IS NULL OR s.Sifra_Oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @Sif_GrOrg))
  AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (@VlIzl IS NULL OR @VlIzl = 'S' OR s.VlIzl = @VlIzl)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg)
  AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj) AND (@Sifra_Reg IS NULL OR k.Sifra_reg = @Sifra_Reg)
  AND (@Sifra_Pat IS NULL OR CAST(CASE WHEN @KomercKako = 'T' THEN k.Sifra_Pat ELSE d.Sifra_Pat END AS INT) = @Sifra_Pat)
  AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || k.Sifra_Grad || ',') > 0)
  AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || k.Sifra_reg || ',') > 0)
  AND (@TipKup IS NULL OR instr(',' || replace(replace(@TipKup, '''', ''), ' ', '') || ',', ',' || k.TipKup || ',') > 0)
  AND (@KDrugo1 IS NULL OR CAST(k.Kdrugo1 AS INT) = CAST(@KDrugo1 AS INT)) AND (@KDrugo2 IS NULL OR CAST(k.Kdrugo2 AS INT) = CAST(@KDrugo2 AS INT)) AND (@KDrugo3 IS NULL OR CAST(k.Kdrugo3 AS INT) = CAST(@KDrugo3 AS INT))
  AND (@KDrugo4 IS NULL OR CAST(k.Kdrugo4 AS INT) = CAST(@KDrugo4 AS INT)) AND (@KDrugo5 IS NULL OR CAST(k.Kdrugo5 AS INT) = CAST(@KDrugo5 AS INT)) AND (@KDrugo6 IS NULL OR CAST(k.Kdrugo6 AS INT) = CAST(@KDrugo6 AS INT))
  AND (@KDrugo7 IS NULL OR CAST(k.Kdrugo7 AS INT) = CAST(@KDrugo7 AS INT))
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7) AND (@Kto IS NULL OR a.kto = @Kto)
GROUP BY 1, 2, 3, 4, 5, 6, 7, 8
ORDER BY 1, 2, 3, 5, 7;
