-- Stand-in for SQL Server: procedure sp_Pregled_Narac_Art_LANRAVAN (IzvMater.AnalNaracki.vb AnalNaracki;
-- a-anal_naracki with Konfig firmarpt LANRAVAN, output Ekran): the items of stored orders (Naracki,
-- StaNaracki) by article: ordered quantity and value, what was realised on them (Stavr items carrying
-- the order's NarID), what is left, and the article's current stock in the units of the group
-- @Sif_GrOrg_TekZal (SGrOrg; receipts in, issues out). Filters: order type, unit (@Sifra_OE or the
-- list @KoiOE), number and date ranges, client, object, agent, the type's direction (@VlIzl), article
-- range, group and subgroup, delivery dates and @Realiz (D realised, N open, S all).
WITH Real AS (
    SELECT CAST(s.NarID AS INT) AS NarID, s.Sifra_Art, SUM(s.Kolic) AS Kolic FROM Stavr s
    WHERE s.NarID IS NOT NULL AND s.NarID <> '' GROUP BY CAST(s.NarID AS INT), s.Sifra_Art),
Zal AS (
    SELECT s.Sifra_Art, SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS TekZal FROM Stavr s
    WHERE s.Sifra_OE IN (SELECT g.Sifra_OE FROM SGrOrg g WHERE g.Sif_GrOrg = @Sif_GrOrg_TekZal) GROUP BY s.Sifra_Art)
SELECT n.Sifra_oe AS Sifra_OE, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, n.Datum_nar AS Datum_Nar,
       n.Sifra_Kup, k.ImeKup, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic, s.DokCena,
       ROUND(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0), 2) AS Iznos,
       IFNULL(r.Kolic, 0) AS Realizirano, s.Kolic - IFNULL(r.Kolic, 0) AS Ostanato,
       CASE WHEN @Sif_GrOrg_TekZal IS NULL THEN NULL ELSE IFNULL(z.TekZal, 0) END AS TekZal
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
LEFT JOIN Komint k ON k.Sifra_Kup = n.Sifra_Kup
LEFT JOIN Real r ON r.NarID = n.NarID AND r.Sifra_Art = s.Sifra_Art
LEFT JOIN Zal z ON z.Sifra_Art = s.Sifra_Art
WHERE (@Sifra_Nar IS NULL OR ',' || @Sifra_Nar || ',' LIKE '%,' || n.Sifra_nar || ',%')
  AND (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || n.Sifra_oe || ',%')
  AND (@Broj_Nar_Od IS NULL OR n.Broj_nar >= @Broj_Nar_Od) AND (@Broj_Nar_Do IS NULL OR n.Broj_nar <= @Broj_Nar_Do)
  AND (@Datum_Nar_Od IS NULL OR n.Datum_nar >= date(@Datum_Nar_Od)) AND (@Datum_Nar_Do IS NULL OR n.Datum_nar < date(@Datum_Nar_Do, '+1 day'))
  AND (@Datum_Ispor_Od IS NULL OR n.Dat_Isporaka >= date(@Datum_Ispor_Od)) AND (@Datum_Ispor_Do IS NULL OR n.Dat_Isporaka < date(@Datum_Ispor_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR n.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR n.Sifra_Obj = @Sifra_Obj)
  AND (@VlIzl IS NULL OR t.VlIzl = @VlIzl) AND (@Sifra_Pat IS NULL OR n.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Sifra_Gr IS NULL OR a.Sifra_Podg IN (SELECT p.Sifra_Podg FROM Podgrupi p WHERE p.Sifra_Gr = @Sifra_Gr))
  AND (@Realiz IS NULL OR @Realiz = 'S' OR IFNULL(n.Realiziran, 'N') = @Realiz)
ORDER BY n.Sifra_oe, n.Sifra_nar, n.Broj_nar, s.RBr;
