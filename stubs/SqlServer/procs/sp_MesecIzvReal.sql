-- Stand-in for SQL Server: procedure sp_MesecIzvReal, the integrated realization (a-mes_izv_real,
-- IzvMater.PreglMesecIzvReal): the items of the sales document types @TipDokProd (a list) in the
-- date range (none: all dates), domestic (@Dev 'N', no currency), export ('D') or transit ('T'),
-- of the sales rep @Sifra_Pat, summed by @PrikaziPo: P sales rep, D division, K client, otherwise
-- article; the quantity, the value without tax after discount and that value in EUR at @Kurs_EUR.
SELECT CASE @PrikaziPo WHEN 'P' THEN d.Sifra_Pat WHEN 'D' THEN d.Sifra_Div WHEN 'K' THEN d.Sifra_Kup ELSE s.Sifra_Art END AS Sifra,
       CASE @PrikaziPo WHEN 'P' THEN pt.ImePat WHEN 'D' THEN dv.ImeDiv WHEN 'K' THEN k.ImeKup ELSE a.ImeArt END AS Ime,
       SUM(s.Kolic) AS Kolic,
       SUM(s.Kolic * s.Cena * (1 - IFNULL(s.Uces, 0) / 100.0)) AS Iznos,
       ROUND(SUM(s.Kolic * s.Cena * (1 - IFNULL(s.Uces, 0) / 100.0)) / NULLIF(@Kurs_EUR, 0), 2) AS IznosEUR
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Patnici pt ON pt.Sifra_Pat = d.Sifra_Pat
LEFT JOIN Divizii dv ON dv.Sifra_Div = d.Sifra_Div
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@TipDokProd IS NULL OR ',' || REPLACE(REPLACE(@TipDokProd, ' ', ''), '''', '') || ',' LIKE '%,' || s.Sifra_Dok || ',%')
  AND (@DatOd IS NULL OR s.Datum_Dok >= @DatOd) AND (@DatDo IS NULL OR s.Datum_Dok <= @DatDo)
  AND (@Dev IS NULL OR @Dev = 'T' OR (@Dev = 'N' AND IFNULL(d.KojaVal, '') = '') OR (@Dev = 'D' AND IFNULL(d.KojaVal, '') <> ''))
  AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
GROUP BY 1, 2
ORDER BY 1;
