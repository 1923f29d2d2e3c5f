-- Stand-in for SQL Server: procedure sp_PregledKorisnici_BezTipKor_Limit (IzvFin.KontrPreglKor, the
-- card holders' control review a-kart_kontr_pregl): the card holders (KartKor) from @Sifra_Kor_Od
-- to @Sifra_Kor_Do of client @Sifra_Kup that have no card type or no limit, with their unit,
-- client and the client's name.
SELECT k.Sifra_OE AS Sifra_OE, k.Sifra_Kor AS Sifra_Kor, k.ImeKor AS ImeKor, k.SMesto AS SMesto, k.Sifra_Kup AS Sifra_Kup,
       COALESCE(m.ImeKup, '') AS ImeKup, COALESCE(k.Sifra_TipKartKor, '') AS Sifra_TipKartKor, COALESCE(k.Nov_Limit, 0) AS Nov_Limit,
       k.Aktiven AS Aktiven
FROM KartKor k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
WHERE (COALESCE(k.Sifra_TipKartKor, '') = '' OR COALESCE(k.Nov_Limit, 0) = 0)
  AND (@Sifra_Kor_Od IS NULL OR k.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR k.Sifra_Kor <= @Sifra_Kor_Do)
  AND (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup)
ORDER BY k.Sifra_Kor, k.Sifra_OE;
