-- Stand-in for SQL Server: procedure sp_PrometKons, the consignment warehouse's turnover by article
-- (a-preg_konsig "Kart kons" and "Nal carina", IzvMater.Konsignacija): the items (DevStavKons) of the
-- stored consignment documents (DevKons) of the units listed in @Koi_OE, entries (VlIzl V) dated
-- @Dat_Od_Vlez to @Dat_Do_Vlez and exits (I) dated @Dat_Od_Izlez to @Dat_Do_Izlez, summed per article:
-- quantity in, out and left, and the values in the currency (in denars at each document's rate when
-- @VoDenari is 'D').
-- Filters when given: the document types listed in @Koi_TipDok, the number, article and client
-- ranges, the client's account (@Kto), group, subgroup, location, brand (KatArt.sifra_drg) and the
-- customs tariff number (@CarBroj).
SELECT s.Sifra_Art, MIN(a.ImeArt) AS ImeArt, MIN(a.EdMera) AS EdMera, MIN(a.CarBroj) AS CarBroj,
       SUM(CASE WHEN k.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN k.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
       SUM(CASE WHEN k.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Saldo,
       ROUND(SUM(CASE WHEN k.VlIzl = 'V' THEN 1 ELSE 0 END * s.Kolic * s.DevCena * CASE WHEN @VoDenari = 'D' THEN IFNULL(k.Kurs, 1) ELSE 1 END), 2) AS VrVlez,
       ROUND(SUM(CASE WHEN k.VlIzl = 'I' THEN 1 ELSE 0 END * s.Kolic * s.DevCena * CASE WHEN @VoDenari = 'D' THEN IFNULL(k.Kurs, 1) ELSE 1 END), 2) AS VrIzlez
FROM DevKons k
JOIN DevStavKons s ON s.Sifra_Oe = k.Sifra_OE AND s.Sifra_Dok = k.Sifra_Dok AND s.Broj_Kons = k.Broj_Kons
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_kup
WHERE ',' || REPLACE(IFNULL(@Koi_OE, k.Sifra_OE), ' ', '') || ',' LIKE '%,' || k.Sifra_OE || ',%'
  AND (k.VlIzl <> 'V' OR ((@Dat_Od_Vlez IS NULL OR date(k.Datum_dok) >= date(@Dat_Od_Vlez)) AND (@Dat_Do_Vlez IS NULL OR date(k.Datum_dok) <= date(@Dat_Do_Vlez))))
  AND (k.VlIzl <> 'I' OR ((@Dat_Od_Izlez IS NULL OR date(k.Datum_dok) >= date(@Dat_Od_Izlez)) AND (@Dat_Do_Izlez IS NULL OR date(k.Datum_dok) <= date(@Dat_Do_Izlez))))
  AND (@Koi_TipDok IS NULL OR ',' || REPLACE(REPLACE(@Koi_TipDok, '''', ''), ' ', '') || ',' LIKE '%,' || k.Sifra_Dok || ',%')
  AND (@Broj_KonsOd IS NULL OR k.Broj_Kons >= @Broj_KonsOd) AND (@Broj_KonsDo IS NULL OR k.Broj_Kons <= @Broj_KonsDo)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR k.Sifra_kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_kup <= @Sifra_Kup_Do)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
  AND (@CarBroj IS NULL OR a.CarBroj = @CarBroj)
GROUP BY s.Sifra_Art
ORDER BY s.Sifra_Art;
