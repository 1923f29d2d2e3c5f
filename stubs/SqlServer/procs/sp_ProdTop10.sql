-- Stand-in for SQL Server: procedure sp_ProdTop10 (a-plan_real_period, the "Nedelen" tab with "Top
-- 10", IzvPlan.PlanMesProd with PoTop10): the week's ten biggest buyers: the outgoing items (Stavr
-- VlIzl 'I') of the units @KoiOE (one code or a list; none: all) from @Datum_Od to @Datum_Do, one row
-- a client (Rbr its place by value), with the quantity and value; filters of article range, group,
-- subgroup, brand (sifra_drg) and client; @RazbijSostav 'D' counts a sold article that has a bill of
-- material (Sostav) as its materials (quantity per Za_Kolku pieces). @Podred A orders the ten by
-- name, S by code, P by the sales. Named only: @ImePlan and @Sifra_OEPlan, the plan the screen requires:
-- plans are kept by article (PlanAzSta), the ten are clients, so no plan stands beside them.
WITH K AS (
    SELECT s.Sifra_Kup, SUM(s.Kolic * COALESCE(c.Ima_Kolic / IFNULL(NULLIF(c.Za_Kolku, 0), 1), 1)) AS Kolic, SUM(s.Kolic * s.Cena) AS Vrednost
    FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.sifra_podg
    LEFT JOIN (SELECT c0.Sifra_Art, c0.Ima_Kolic, c0.Za_Kolku FROM Sostav c0) c ON IFNULL(@RazbijSostav, 'N') = 'D' AND c.Sifra_Art = s.Sifra_Art
    WHERE s.VlIzl = 'I' AND s.Sifra_Kup IS NOT NULL AND date(s.Datum_Dok) >= date(@Datum_Od) AND date(s.Datum_Dok) <= date(@Datum_Do)
      AND (@KoiOE IS NULL OR ',' || REPLACE(REPLACE(@KoiOE, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
      AND (@Komint IS NULL OR s.Sifra_Kup = @Komint)
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.sifra_podg = @Sifra_Podg)
      AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
    GROUP BY s.Sifra_Kup),
T AS (SELECT K.*, (SELECT COUNT(*) FROM K k2 WHERE k2.Vrednost > K.Vrednost) + 1 AS Rbr FROM K)
SELECT T.Rbr, T.Sifra_Kup, m.ImeKup, T.Kolic, T.Vrednost
FROM T LEFT JOIN Komint m ON m.Sifra_Kup = T.Sifra_Kup
WHERE T.Rbr <= 10
ORDER BY CASE @Podred WHEN 'A' THEN m.ImeKup WHEN 'S' THEN T.Sifra_Kup ELSE printf('%05d', T.Rbr) END, T.Sifra_Kup;
