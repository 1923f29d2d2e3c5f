-- Stand-in for SQL Server: procedure sp_Kumul_IzvZaProd_POdmetnat (IzvKomerc.KumulProd, a-kumul_prod when
-- Konfig firmaxml is RALLAZA): the day's and the cumulative sales as sp_Kumul_IzvZaProd, with the
-- approvals given on the articles deducted: by article code (its first @KolkuMesta characters), what
-- went out of the units (document items VlIzl I, of document type @TipDokProd if given) less the net
-- approvals (StaDokrOdobr of the approval documents, by their date) on @Datum_Do (@Mesecno_Dnevno M: in
-- its month) and from @Datum_Od to @Datum_Do, quantity and value; the totals of both values set
-- @DenKrVrednost and @KumKrVrednost. Filtered by unit, articles, buyers, group, subgroup and brand; in
-- the order @Podred (A name, otherwise code).
WITH Izl AS (
    SELECT substr(s.Sifra_Art, 1, COALESCE(NULLIF(@KolkuMesta, 0), 20)) AS Sifra, k.ImeArt, s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
               / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END AS Vred,
           CASE WHEN @Mesecno_Dnevno = 'M' THEN strftime('%Y-%m', s.Datum_Dok) = strftime('%Y-%m', @Datum_Do)
                ELSE date(s.Datum_Dok) = date(@Datum_Do) END AS DenDa
    FROM Stavr s
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE s.VlIzl = 'I'
      AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
      AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
      AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)

    UNION ALL
    SELECT substr(o.Sifra_Art, 1, COALESCE(NULLIF(@KolkuMesta, 0), 20)), k.ImeArt, 0, -o.OdobrNeto,
           CASE WHEN @Mesecno_Dnevno = 'M' THEN strftime('%Y-%m', d.Datum_dok) = strftime('%Y-%m', @Datum_Do)
                ELSE date(d.Datum_dok) = date(@Datum_Do) END
    FROM StaDokrOdobr o
    JOIN Dokr d ON d.Sifra_oe = o.Sifra_Oe AND d.Sifra_dok = o.Sifra_Dok AND d.Broj_dok = o.Broj_Dok
    JOIN KatArt k ON k.Sifra_Art = o.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    WHERE (@Sifra_OE IS NULL OR o.Sifra_Oe = @Sifra_OE)
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@Sifra_Art_Od IS NULL OR o.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR o.Sifra_Art <= @Sifra_Art_Do)
      AND (@Sifra_Kup_Od IS NULL OR d.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR d.Sifra_Kup <= @Sifra_Kup_Do)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
)
SELECT Sifra, MIN(ImeArt) AS Ime,
       SUM(CASE WHEN DenDa THEN Kolic ELSE 0 END) AS DenKolic, ROUND(SUM(CASE WHEN DenDa THEN Vred ELSE 0 END), 2) AS DenVrednost,
       SUM(Kolic) AS KumKolic, ROUND(SUM(Vred), 2) AS KumVrednost,
       (SELECT ROUND(SUM(CASE WHEN DenDa THEN Vred ELSE 0 END), 2) FROM Izl) AS DenKrVrednost,
       (SELECT ROUND(SUM(Vred), 2) FROM Izl) AS KumKrVrednost
FROM Izl
GROUP BY Sifra
ORDER BY CASE WHEN @Podred = 'A' THEN Ime END, Sifra;
