-- Stand-in for SQL Server: procedure sp_Pregl_KartKor_Komint @Sifra_Kup, @KoiKart (a-kart_preglkomint,
-- IzvFin.PreglKomintKor): per client its card holders (active D, inactive N, otherwise all), their
-- limits, and what the holders' accounts charged (KartProm F), what they paid (U) and the balance.
SELECT k.Sifra_Kup, m.ImeKup, COUNT(*) AS BrojKorisnici, SUM(IFNULL(k.Nov_Limit, 0)) AS Limit_Kor,
    IFNULL(SUM((SELECT SUM(p.Dolzi) FROM KartProm p WHERE p.Sifra_Kor = k.Sifra_Kor)), 0) AS Dolzi,
    IFNULL(SUM((SELECT SUM(p.Pobaruva) FROM KartProm p WHERE p.Sifra_Kor = k.Sifra_Kor)), 0) AS Pobaruva,
    IFNULL(SUM((SELECT SUM(p.Dolzi - p.Pobaruva) FROM KartProm p WHERE p.Sifra_Kor = k.Sifra_Kor)), 0) AS Saldo
FROM KartKor k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup
WHERE (@Sifra_Kup IS NULL OR k.Sifra_Kup = @Sifra_Kup) AND (IFNULL(@KoiKart, '') NOT IN ('D', 'N') OR IFNULL(k.Aktiven, 'D') = @KoiKart)
GROUP BY k.Sifra_Kup, m.ImeKup ORDER BY k.Sifra_Kup;
