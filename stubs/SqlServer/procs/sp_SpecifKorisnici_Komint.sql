-- Stand-in for SQL Server: procedure sp_SpecifKorisnici_Komint (PodgKorisnici "SK", a-speckomint_kor):
-- sp_SpecifKorisnici's values summed by the cards' buyer: how many cards, before @Datum_Od (when
-- @So_Pocetna is D), in the period and in all; @IznosOd the least total; in the order @Podred (A
-- name, V value, otherwise code).
WITH Izl AS (
    SELECT d.Sifra_oe, d.Sifra_Kor, date(d.Datum_dok) AS Datum,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
    WHERE COALESCE(d.Sifra_Kor, '') <> '' AND s.VlIzl = 'I' AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
)
SELECT COALESCE(k.Sifra_Kup, '') AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup, COUNT(DISTINCT k.Sifra_OE || '/' || k.Sifra_Kor) AS BrKartici,
       ROUND(COALESCE(SUM(CASE WHEN @So_Pocetna = 'D' AND i.Datum < date(@Datum_Od) THEN i.Vred END), 0), 2) AS Pocetna,
       ROUND(COALESCE(SUM(CASE WHEN @Datum_Od IS NULL OR i.Datum >= date(@Datum_Od) THEN i.Vred END), 0), 2) AS Promet,
       ROUND(COALESCE(SUM(CASE WHEN @So_Pocetna = 'D' OR @Datum_Od IS NULL OR i.Datum >= date(@Datum_Od) THEN i.Vred END), 0), 2) AS Vkupno
FROM KartKor k
LEFT JOIN Izl i ON i.Sifra_Kor = k.Sifra_Kor AND i.Sifra_oe = k.Sifra_OE
LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
WHERE (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE)
  AND (COALESCE(@KoiOE, '') = '' OR ',' || @KoiOE || ',' LIKE '%,' || k.Sifra_OE || ',%')
  AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup) AND (@Aktiven IS NULL OR k.Aktiven = @Aktiven)
  AND (@Sifra_TipKartKor IS NULL OR k.Sifra_TipKartKor = @Sifra_TipKartKor)
GROUP BY 1
HAVING @IznosOd IS NULL OR Vkupno >= @IznosOd
ORDER BY CASE @Podred WHEN 'A' THEN ImeKup END, CASE WHEN @Podred = 'V' THEN -Vkupno END, 1;
