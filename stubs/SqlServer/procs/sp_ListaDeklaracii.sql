-- Stand-in for SQL Server: procedure sp_ListaDeklaracii, the list of customs declarations of the
-- consignment warehouse (a-preg_konsig, IzvMater.Konsignacija): each item (DevStavKons) of the stored
-- consignment documents (DevKons) of the units listed in @Koi_OE ("88,89"), an entry (VlIzl V) dated
-- @Dat_Od_Vlez to @Dat_Do_Vlez and an exit (I) dated @Dat_Od_Izlez to @Dat_Do_Izlez (open ends when
-- null), with its declaration (ECD), client, article, quantity, price in the currency and its value
-- (in denars at the document's rate when @VoDenari is 'D'). Filters when given: the document types
-- listed in @Koi_TipDok, the number, article and client ranges, the client's account (@Kto), group,
-- subgroup, location, brand (KatArt.sifra_drg) and the customs tariff number (@CarBroj).
SELECT k.Sifra_OE, k.Sifra_Dok, k.Broj_Kons, k.Datum_dok, k.VlIzl, k.ECD, k.Identif_Br, k.Sifra_kup AS Sifra_Kup, m.ImeKup,
       s.Rbr, s.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera, a.CarBroj, s.Kolic, s.DevCena, k.KojaVal, k.Kurs,
       ROUND(s.Kolic * s.DevCena * CASE WHEN @VoDenari = 'D' THEN IFNULL(k.Kurs, 1) ELSE 1 END, 2) AS Iznos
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
ORDER BY k.Sifra_OE, k.Datum_dok, k.Sifra_Dok, k.Broj_Kons, s.Rbr;
