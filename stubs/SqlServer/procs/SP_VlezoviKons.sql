-- Stand-in for SQL Server: procedure SP_VlezoviKons @Sifra_OE, @sifra_Dok, @KoiArt, @ECD
-- (MaskKonsDok.OdberiKonsDok, from a-preg_konsig's declaration field): the consignment entries
-- (DevKons VlIzl V) under declaration @ECD, of unit @Sifra_OE and type @sifra_Dok when given, with
-- their warehouse date (the first item's Datum_Mag, else the document's date).
SELECT k.Sifra_OE AS sifra_oe, k.Sifra_Dok AS sifra_dok, k.Broj_Kons AS broj_kons, k.ECD AS ecd,
       k.Identif_Br AS identif_br,
       IFNULL((SELECT MIN(s.Datum_Mag) FROM DevStavKons s WHERE s.Sifra_Oe = k.Sifra_OE AND s.Sifra_Dok = k.Sifra_Dok
               AND s.Broj_Kons = k.Broj_Kons), k.Datum_dok) AS datum_mag
FROM DevKons k
WHERE k.VlIzl = 'V' AND TRIM(k.ECD) = TRIM(@ECD)
  AND (@Sifra_OE IS NULL OR k.Sifra_OE = @Sifra_OE) AND (@sifra_Dok IS NULL OR k.Sifra_Dok = @sifra_Dok)
ORDER BY k.Sifra_OE, k.Sifra_Dok, k.Broj_Kons;
