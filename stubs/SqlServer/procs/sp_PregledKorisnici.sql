-- Stand-in for SQL Server: procedure sp_PregledKorisnici (PodgKorisnici "P", a-pregl_kor): the
-- loyalty card holders of the units (@Sifra_OE; @KoiOE a list such as '1,2'), of the buyer, card
-- type, activity and code range given, joined (DodadenNa) from @Dat_Zacl_Od to @Dat_Zacl_Do, born
-- (Datum_Rag) on a day of the month @Den_Raganje_Od..@Den_Raganje_Do and in a month
-- @Mesec_Raganje_Od..@Mesec_Raganje_Do, each with the value of the register's sales to the card
-- (document items VlIzl I of documents with Dokr.Sifra_Kor) from @Dat_Promet_Od to
-- @Dat_Promet_Do: @KorSoPromet P ("with sales", as the screens send it) only those with sales, N
-- only those without, otherwise all;
-- @Promet_Od / @Promet_Do bound that value; in the order @Podred (A name, otherwise code). Called
-- without @Podred (PodgEMail, a-mail_jalvarex) it gives the holders' codes, names and e-mail.
WITH Kor AS (
    SELECT k.Sifra_OE, k.Sifra_Kor, k.ImeKor, k.SMesto, k.LK, k.Aktiven, k.Sifra_Kup, k.Sifra_TipKartKor, k.Nov_Limit,
           COALESCE((SELECT ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)), 2)
                     FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
                     WHERE d.Sifra_Kor = k.Sifra_Kor AND d.Sifra_oe = k.Sifra_OE AND s.VlIzl = 'I'
                       AND (@Dat_Promet_Od IS NULL OR date(d.Datum_dok) >= date(@Dat_Promet_Od))
                       AND (@Dat_Promet_Do IS NULL OR date(d.Datum_dok) <= date(@Dat_Promet_Do))), 0) AS Promet
    FROM KartKor k
    WHERE (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE)
      AND (COALESCE(@KoiOE, '') = '' OR ',' || @KoiOE || ',' LIKE '%,' || k.Sifra_OE || ',%')
      AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup) AND (@Aktiven IS NULL OR k.Aktiven = @Aktiven)
      AND (@Sifra_TipKartKor IS NULL OR k.Sifra_TipKartKor = @Sifra_TipKartKor)
      AND (@Sifra_Kor_Od IS NULL OR k.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR k.Sifra_Kor <= @Sifra_Kor_Do)
      AND (@Dat_Zacl_Od IS NULL OR date(k.DodadenNa) >= date(@Dat_Zacl_Od)) AND (@Dat_Zacl_Do IS NULL OR date(k.DodadenNa) <= date(@Dat_Zacl_Do))
      AND (@Den_Raganje_Od IS NULL OR CAST(strftime('%d', k.Datum_Rag) AS INT) >= @Den_Raganje_Od)
      AND (@Den_Raganje_Do IS NULL OR CAST(strftime('%d', k.Datum_Rag) AS INT) <= @Den_Raganje_Do)
      AND (@Mesec_Raganje_Od IS NULL OR CAST(strftime('%m', k.Datum_Rag) AS INT) >= @Mesec_Raganje_Od)
      AND (@Mesec_Raganje_Do IS NULL OR CAST(strftime('%m', k.Datum_Rag) AS INT) <= @Mesec_Raganje_Do)
),
Red AS (SELECT c.Sifra_OE, c.Sifra_Kor, c.ImeKor, c.SMesto, c.LK, c.Aktiven, c.Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup,
       c.Sifra_TipKartKor, COALESCE(t.Ime_TipKartKor, '') AS ImeKartKor, c.Nov_Limit, c.Promet
FROM Kor c
LEFT JOIN Komint m ON m.Sifra_Kup = c.Sifra_Kup
LEFT JOIN TipKartKor t ON t.Sifra_TipKartKor = c.Sifra_TipKartKor
WHERE (COALESCE(@KorSoPromet, 'S') NOT IN ('P', 'N') OR (c.Promet <> 0) = (@KorSoPromet = 'P'))
  AND (@Promet_Od IS NULL OR c.Promet >= @Promet_Od) AND (@Promet_Do IS NULL OR c.Promet <= @Promet_Do)),
RedS_ AS (SELECT * FROM Red), RedA_ AS (SELECT * FROM Red), RedK_ AS (SELECT * FROM Red),
Red_ AS (SELECT r.Sifra_OE, r.Sifra_Kor, r.ImeKor, k.EMail FROM Red r JOIN KartKor k ON k.Sifra_OE = r.Sifra_OE AND k.Sifra_Kor = r.Sifra_Kor)
SELECT * FROM [Red{@Podred}_]
ORDER BY CASE WHEN @Podred = 'A' THEN ImeKor END, Sifra_OE, Sifra_Kor;
