-- Stand-in for SQL Server: procedure rk_Specif_Korisnici_PoArt (IzvEdnost.SpecifPromPoKor, PodgSpecPromKor:
-- a-spec_prod_po_kor_jalvarex, a-spec_prod_po_kor_sos with "Klub karti" cleared): the register's sales
-- by article, and by card holder when @PrikaziKor is 'D': the document items (VlIzl I) from
-- @Datum_Od to @Datum_Do, with or without a card, quantity and value, filtered as
-- rk_Specif_Korisnici_PoArt_KLUB filters (unit, supplier @Kto, articles, group, subgroup, brand,
-- card, card type, the card's buyer); @PrometOd / @PrometDo bound the holder's (or the whole) total.
WITH Izl AS (
    SELECT d.Sifra_oe, d.Sifra_Kor, s.Sifra_Art, s.Kolic,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Dokr d
    JOIN Stavr s ON s.DokrID = d.DokrID
    JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
    LEFT JOIN KartKor k ON k.Sifra_Kor = d.Sifra_Kor AND k.Sifra_OE = d.Sifra_oe
    WHERE s.VlIzl = 'I'
      AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || @KoiOE || ',' LIKE '%,' || d.Sifra_oe || ',%')
      AND (@Datum_Od IS NULL OR date(d.Datum_dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
      AND (@Kto IS NULL OR a.Kto = @Kto)
      AND (@Sifra_ArtOd IS NULL OR s.Sifra_Art >= @Sifra_ArtOd) AND (@Sifra_ArtDo IS NULL OR s.Sifra_Art <= @Sifra_ArtDo)
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Drg IS NULL OR a.Sifra_drg = @Sifra_Drg)
      AND (@Sifra_Kor IS NULL OR d.Sifra_Kor = @Sifra_Kor)
      AND (@Sifra_TipKartKor IS NULL OR k.Sifra_TipKartKor = @Sifra_TipKartKor)
      AND (@Sifra_Kup_KartKor IS NULL OR k.Sifra_Kup = @Sifra_Kup_KartKor)
)
SELECT CASE WHEN @PrikaziKor = 'D' THEN COALESCE(i.Sifra_Kor, '') ELSE '' END AS Sifra_Kor,
       CASE WHEN @PrikaziKor = 'D' THEN COALESCE(k.ImeKor, '') ELSE '' END AS ImeKor, i.Sifra_Art AS Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
       SUM(i.Kolic) AS Kolic, ROUND(SUM(i.Vred), 2) AS Vrednost,
       (SELECT ROUND(SUM(j.Vred), 2) FROM Izl j WHERE @PrikaziKor <> 'D' OR COALESCE(j.Sifra_Kor, '') = COALESCE(i.Sifra_Kor, '')) AS VkPromet
FROM Izl i
JOIN KatArt a ON a.Sifra_Art = i.Sifra_Art
LEFT JOIN KartKor k ON k.Sifra_Kor = i.Sifra_Kor AND k.Sifra_OE = i.Sifra_oe
GROUP BY CASE WHEN @PrikaziKor = 'D' THEN COALESCE(i.Sifra_Kor, '') ELSE '' END, i.Sifra_Art
HAVING (@PrometOd IS NULL OR VkPromet >= @PrometOd) AND (@PrometDo IS NULL OR VkPromet <= @PrometDo)
ORDER BY 1, i.Sifra_Art;
