-- Stand-in for SQL Server: procedure sp_Odobrenie_Analitika_Art (IzvMater.AAnalOdobr,
-- a-anal-odobr-art): the lines of the approvals per document (StaDokrOdobr with their header in Dokr)
-- by type, unit (@Sifra_OE or the list @KoiOE), unit group, date range, client, in/out (@VlIzl),
-- article range, group, subgroup, brand and the checked types @TipDokProd. @Zbirno: none, one row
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
GROUP BY 1, 2, 3, 4, 5, 6, 7, 8
ORDER BY 1, 2, 3, 5, 7;
