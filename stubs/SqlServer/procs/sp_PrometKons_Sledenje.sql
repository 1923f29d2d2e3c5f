-- Stand-in for SQL Server: procedure sp_PrometKons_Sledenje, the follow-up of the consignment warehouse
-- (a-preg_konsig "Sled kons", IzvMater.SledBankGar): the items (DevStavKons) of the stored consignment
-- documents (DevKons) of unit @Sifra_OE dated @Datum_Od to @Datum_Do in date order, each an entry
-- (Vlez) or an exit (Izlez) with its value in the currency (in denars at the document's rate when
-- @VoDenari is 'D'); outputs @PocSost, @PocVlez and @PocIzlez, the quantities left, in and out before
-- @Datum_Od (0 when none). The filters of sp_ListaDeklaracii apply (types, numbers, articles, clients,
-- account, group, subgroup, location, brand, tariff number); @CarDanProc, @Garancija (the bank
-- guarantee) and @Magacioner have nothing here to be read from.
DROP TABLE IF EXISTS temp.SledKons;
CREATE TEMP TABLE SledKons AS
SELECT k.Sifra_OE, k.Sifra_Dok, k.Broj_Kons, k.Datum_dok, k.VlIzl, k.ECD, k.Sifra_kup AS Sifra_Kup, m.ImeKup, s.Rbr, s.Sifra_Art, a.ImeArt AS ImeArt,
       CASE WHEN k.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez, CASE WHEN k.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       ROUND(s.Kolic * s.DevCena * CASE WHEN @VoDenari = 'D' THEN IFNULL(k.Kurs, 1) ELSE 1 END, 2) AS Iznos,
       @Datum_Od IS NOT NULL AND date(k.Datum_dok) < date(@Datum_Od) AS Pred
FROM DevKons k
JOIN DevStavKons s ON s.Sifra_Oe = k.Sifra_OE AND s.Sifra_Dok = k.Sifra_Dok AND s.Broj_Kons = k.Broj_Kons
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_kup
WHERE (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE)
  AND (@Datum_Do IS NULL OR date(k.Datum_dok) <= date(@Datum_Do))
  AND (@Koi_TipDok IS NULL OR ',' || REPLACE(REPLACE(@Koi_TipDok, '''', ''), ' ', '') || ',' LIKE '%,' || k.Sifra_Dok || ',%')
  AND (@Broj_KonsOd IS NULL OR k.Broj_Kons >= @Broj_KonsOd) AND (@Broj_KonsDo IS NULL OR k.Broj_Kons <= @Broj_KonsDo)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR k.Sifra_kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_kup <= @Sifra_Kup_Do)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
  AND (@CarBroj IS NULL OR a.CarBroj = @CarBroj)
;
SELECT Sifra_OE, Sifra_Dok, Broj_Kons, Datum_dok, VlIzl, ECD, Sifra_Kup, ImeKup, Rbr, Sifra_Art, ImeArt, Vlez, Izlez, Iznos
FROM SledKons WHERE NOT Pred ORDER BY Datum_dok, Sifra_Dok, Broj_Kons, Rbr;
SELECT IFNULL(SUM(Vlez) - SUM(Izlez), 0) AS PocSost, IFNULL(SUM(Vlez), 0) AS PocVlez, IFNULL(SUM(Izlez), 0) AS PocIzlez FROM SledKons WHERE Pred;
DROP TABLE temp.SledKons;
