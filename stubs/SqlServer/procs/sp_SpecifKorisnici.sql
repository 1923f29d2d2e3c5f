-- Stand-in for SQL Server: procedure sp_SpecifKorisnici (PodgKorisnici "S", a-spec_kor): by card
-- holder of the units, buyer, card type, activity and code range given: the value of the
-- register's documents with the card (Dokr.Sifra_Kor) before @Datum_Od (when @So_Pocetna is D),
-- from @Datum_Od to @Datum_Do, and the total; @IznosOd the least total; in the order @Podred (A
-- name, V value, otherwise code). Called without @So_Pocetna (ObrGrupnaUplKor, a-grpuplkor) it
-- gives each holder's card account balance (KartProm Dolzi - Pobaruva with the holder's buyer) up to
-- @Datum_Do instead, as Sifra_kor and Saldo.
WITH Izl AS (
    SELECT d.Sifra_oe, d.Sifra_Kor, date(d.Datum_dok) AS Datum,
           s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
    WHERE COALESCE(d.Sifra_Kor, '') <> '' AND s.VlIzl = 'I' AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
),
Spec AS (
SELECT k.Sifra_OE, k.Sifra_Kor, k.ImeKor, k.Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup, k.Sifra_TipKartKor,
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
  AND (@Sifra_Kor_Od IS NULL OR k.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR k.Sifra_Kor <= @Sifra_Kor_Do)
GROUP BY k.Sifra_OE, k.Sifra_Kor
HAVING @IznosOd IS NULL OR Vkupno >= @IznosOd),
SpecN_ AS (SELECT * FROM Spec), SpecD_ AS (SELECT * FROM Spec),
Spec_ AS (SELECT s.Sifra_OE, s.Sifra_Kor, s.ImeKor, s.Sifra_Kup, s.Sifra_TipKartKor, s.Pocetna, s.Promet, s.Vkupno,
    COALESCE((SELECT ROUND(SUM(COALESCE(p.Dolzi, 0) - COALESCE(p.Pobaruva, 0)), 2) FROM KartProm p
              WHERE p.Sifra_Kor = s.Sifra_Kor AND p.Sifra_Kup = s.Sifra_Kup AND (@Datum_Do IS NULL OR date(p.Datum_Ska) <= date(@Datum_Do))), 0) AS Saldo
    FROM Spec s)
SELECT * FROM [Spec{@So_Pocetna}_]
ORDER BY CASE @Podred WHEN 'A' THEN ImeKor END, CASE WHEN @Podred = 'V' THEN -Vkupno END, Sifra_OE, Sifra_Kor;
