-- Stand-in for SQL Server: procedure sp_TopLista_Komerc (IzvKomerc.PodgNarac, a-podg_narac: the
-- articles to order): by article, what went out of the units (document items VlIzl I) from
-- @Datum_Od to @Datum_Do, its value, what went out in the current period @Datum2_Od .. @Datum2_Do,
-- and the stock now (of @ZalihaOE1 .. 3 when given, otherwise of the units sold from); filtered
-- by unit, articles, buyers, group, subgroup, supplier (@Kto) and brand; in the order @Podred
-- (S code, A name, 1 documents, 2 quantity, 3 value, otherwise the stock, lowest first).
WITH Art AS (
    SELECT k.Sifra_Art, k.ImeArt, k.EdMera,
           COUNT(DISTINCT CASE WHEN s.VlIzl = 'I' AND date(s.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do) THEN COALESCE(s.DokrID, s.DokID) END) AS BrIzlezi,
           SUM(CASE WHEN s.VlIzl = 'I' AND date(s.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do) THEN s.Kolic ELSE 0 END) AS Kolic,
           ROUND(SUM(CASE WHEN s.VlIzl = 'I' AND date(s.Datum_Dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
                          THEN s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                               / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END ELSE 0 END), 2) AS Vrednost,
           SUM(CASE WHEN s.VlIzl = 'I' AND date(s.Datum_Dok) BETWEEN date(@Datum2_Od) AND date(@Datum2_Do) THEN s.Kolic ELSE 0 END) AS KolicTek,
           SUM(CASE WHEN (@ZalihaOE1 IS NULL AND @ZalihaOE2 IS NULL AND @ZalihaOE3 IS NULL) OR s.Sifra_OE IN (@ZalihaOE1, @ZalihaOE2, @ZalihaOE3)
                    THEN CASE s.VlIzl WHEN 'V' THEN s.Kolic ELSE -s.Kolic END ELSE 0 END) AS Zaliha
    FROM KatArt k
    JOIN Stavr s ON s.Sifra_Art = k.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE OR s.Sifra_OE IN (@ZalihaOE1, @ZalihaOE2, @ZalihaOE3))
      AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR s.VlIzl = 'V' OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od)
      AND (@Sifra_Kup_Do IS NULL OR s.VlIzl = 'V' OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
    GROUP BY k.Sifra_Art
)
SELECT Sifra_Art, ImeArt, EdMera, BrIzlezi, Kolic, Vrednost, KolicTek, Zaliha
FROM Art
WHERE Kolic <> 0 OR KolicTek <> 0
ORDER BY CASE @Podred WHEN 'S' THEN Sifra_Art WHEN 'A' THEN ImeArt END,
         CASE @Podred WHEN '1' THEN -BrIzlezi WHEN '2' THEN -Kolic WHEN '3' THEN -Vrednost WHEN 'Z' THEN Zaliha END, Sifra_Art;
