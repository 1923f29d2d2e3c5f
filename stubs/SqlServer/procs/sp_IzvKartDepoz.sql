-- Stand-in for SQL Server: procedure sp_IzvKartDepoz (IzvFin.DepozKorisnici, the card holders'
-- deposits a-izvdepoz): the deposits (KartDepoz) from @Datum_Od to @Datum_Do of the holders from
-- @Sifra_Kor_Od to @Sifra_Kor_Do, with the holder's and the client's names; @Specif D one row per
-- deposit with the holder's running balance, N (the specification) one row per holder with the
-- totals received and returned and what is left.
SELECT d.Broj_Depoz AS Broj_Depoz, d.Datum AS Datum, d.Sifra_Kor AS Sifra_Kor, COALESCE(k.ImeKor, '') AS ImeKor,
       d.Sifra_Kup AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup, d.Primen_Izn AS Primen_Izn, d.Vraten_Izn AS Vraten_Izn,
       SUM(d.Primen_Izn - d.Vraten_Izn) OVER (PARTITION BY d.Sifra_Kor ORDER BY d.Datum, d.Broj_Depoz ROWS UNBOUNDED PRECEDING) AS Saldo
FROM KartDepoz d
LEFT JOIN (SELECT Sifra_Kor, MAX(ImeKor) AS ImeKor FROM KartKor GROUP BY Sifra_Kor) k ON k.Sifra_Kor = d.Sifra_Kor
LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
WHERE COALESCE(@Specif, 'D') <> 'N'
  AND (@Datum_Od IS NULL OR d.Datum >= @Datum_Od) AND (@Datum_Do IS NULL OR d.Datum <= @Datum_Do)
  AND (@Sifra_Kor_Od IS NULL OR d.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR d.Sifra_Kor <= @Sifra_Kor_Do)
UNION ALL
SELECT NULL, MAX(d.Datum), d.Sifra_Kor, COALESCE(MAX(k.ImeKor), ''), MAX(d.Sifra_Kup), COALESCE(MAX(m.ImeKup), ''),
       SUM(d.Primen_Izn), SUM(d.Vraten_Izn), SUM(d.Primen_Izn - d.Vraten_Izn)
FROM KartDepoz d
LEFT JOIN (SELECT Sifra_Kor, MAX(ImeKor) AS ImeKor FROM KartKor GROUP BY Sifra_Kor) k ON k.Sifra_Kor = d.Sifra_Kor
LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
WHERE @Specif = 'N'
  AND (@Datum_Od IS NULL OR d.Datum >= @Datum_Od) AND (@Datum_Do IS NULL OR d.Datum <= @Datum_Do)
  AND (@Sifra_Kor_Od IS NULL OR d.Sifra_Kor >= @Sifra_Kor_Od) AND (@Sifra_Kor_Do IS NULL OR d.Sifra_Kor <= @Sifra_Kor_Do)
GROUP BY d.Sifra_Kor
ORDER BY 3, 2, 1;
