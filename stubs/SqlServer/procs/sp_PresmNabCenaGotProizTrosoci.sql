-- Stand-in for SQL Server: procedure sp_PresmNabCenaGotProizTrosoci, the planned cost price of one
-- unit of a finished product (a-pregplancena-gp): the materials of its bill of material (Sostav,
-- per Za_Kolku of the product) at the current purchase price (@PrikTekCena 'D', KatArt.Nabavna) or
-- at the average price of the receipts (@PrikTekCena 'P': the items taken in, in @Sifra_OeRab when
-- it is given), and the kinds of cost of the production line @Linija (ArtTrosVid: Normativ per
-- Za_Kolku of the product) at each one's price in force today (TrosVCeni). Vid M material, T cost.
WITH r AS (
    SELECT 'M' AS Vid, s.Sifra_Art, s.Sifra_Sur AS Sifra, m.ImeArt AS Ime, m.EdMera,
           1.0 * s.Ima_Kolic / COALESCE(NULLIF(s.Za_Kolku, 0), 1) AS Kolic,
           CASE WHEN @PrikTekCena = 'P' THEN COALESCE(
               (SELECT sum(t.Kolic * t.NabCena) / sum(t.Kolic) FROM Stavr t
                WHERE t.Sifra_Art = s.Sifra_Sur AND t.VlIzl = 'V' AND t.Kolic <> 0 AND (@Sifra_OeRab IS NULL OR t.Sifra_OE = @Sifra_OeRab)), 0)
               ELSE COALESCE(m.Nabavna, 0) END AS Cena
    FROM Sostav s LEFT JOIN KatArt m ON m.Sifra_Art = s.Sifra_Sur
    WHERE s.Sifra_Art = @Sifra_Art
    UNION ALL
    SELECT 'T', @Sifra_Art, CAST(a.Sifra_TrosV AS TEXT), v.ImeTrosV, '',
           1.0 * a.Normativ / COALESCE(NULLIF(a.Za_Kolku, 0), 1),
           COALESCE((SELECT c.Cena FROM TrosVCeni c WHERE c.Sifra_TrosV = a.Sifra_TrosV AND date(c.Vazi_Od) <= date('now', 'localtime')
                     ORDER BY c.Vazi_Od DESC LIMIT 1), 0)
    FROM ArtTrosVid a LEFT JOIN TrosokVid v ON v.Sifra_TrosV = a.Sifra_TrosV
    WHERE @Linija IS NOT NULL AND a.Sifra_Linija = CAST(@Linija AS TEXT)
)
SELECT r.Vid, r.Sifra_Art, k.ImeArt, r.Sifra, r.Ime, r.EdMera, round(r.Kolic, 4) AS Kolic, round(r.Cena, 4) AS Cena,
       round(r.Kolic * r.Cena, 2) AS Iznos
FROM r LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Art
ORDER BY r.Vid, r.Sifra;
