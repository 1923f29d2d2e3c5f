-- Stand-in for SQL Server: procedure sp_PreglKorJalvarexSkr (a-preglkor_jalvarex with "Skraten",
-- PodgKorisnici "P" for the club cards -> IzvMatic.PregKorisniciJalvarex): the short list of the loyalty
-- card holders: unit, card, holder, whether active and the value of the register's sales to the card
-- (document items VlIzl I of documents with Dokr.Sifra_Kor) from @Dat_Promet_Od to @Dat_Promet_Do. The
-- same holders as sp_PreglKorJalvarexStand: of the units (@Sifra_OE; @KoiOE a list such as '1,2';
-- @Sifra_Oe_Podigni the unit the card was issued in), buyer, card type, activity and code range;
-- @KorSoPromet D only those with sales, N only those without; @Promet_Od / @Promet_Do bound that value;
-- in the order @Podred (A name, otherwise code).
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
      AND (@Sifra_Oe_Podigni IS NULL OR k.Sifra_OE = @Sifra_Oe_Podigni)
      AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup) AND (@Aktiven IS NULL OR k.Aktiven = @Aktiven)
      AND (@Sifra_TipKartKor IS NULL OR k.Sifra_TipKartKor = @Sifra_TipKartKor)
      AND (@Sifra_Kor_Od IS NULL OR k.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR k.Sifra_Kor <= @Sifra_Kor_Do)
)
SELECT c.Sifra_OE, c.Sifra_Kor, c.ImeKor, c.Aktiven, c.Promet
FROM Kor c
WHERE (COALESCE(@KorSoPromet, 'S') NOT IN ('D', 'N') OR (c.Promet <> 0) = (@KorSoPromet = 'D'))
  AND (@Promet_Od IS NULL OR c.Promet >= @Promet_Od) AND (@Promet_Do IS NULL OR c.Promet <= @Promet_Do)
ORDER BY CASE WHEN @Podred = 'A' THEN c.ImeKor END, c.Sifra_OE, c.Sifra_Kor;
