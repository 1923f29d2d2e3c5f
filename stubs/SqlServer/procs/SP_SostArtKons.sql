-- Stand-in for SQL Server: procedure SP_SostArtKons (MaskKonsDok.SpecDodPolinja / BiloKoiPolinja,
-- a-konsdok): article @sifra_art on consignment in unit @sifra_oe, from DevStavKons: received on the
-- receipt @sifra_dok/@broj_kons (on every receipt of the unit when they are NULL), its price and package
-- price (the latest receipt's) and what the issues drawn from it took. No row when the article was
-- never received. @koiart is taken as 'S', the one value the program sends.
SELECT (SELECT p.DevCena FROM DevStavKons p WHERE p.Sifra_Oe = @sifra_oe AND p.Sifra_Art = @sifra_art AND p.VlIzl = 'V'
            AND (@sifra_dok IS NULL OR (p.Sifra_Dok = @sifra_dok AND p.Broj_Kons = @broj_kons)) ORDER BY p.Datum_Mag DESC, p.Broj_Kons DESC LIMIT 1) AS devcena,
       (SELECT p.Cena_Pak FROM DevStavKons p WHERE p.Sifra_Oe = @sifra_oe AND p.Sifra_Art = @sifra_art AND p.VlIzl = 'V'
            AND (@sifra_dok IS NULL OR (p.Sifra_Dok = @sifra_dok AND p.Broj_Kons = @broj_kons)) ORDER BY p.Datum_Mag DESC, p.Broj_Kons DESC LIMIT 1) AS cena_pak,
       SUM(r.Kolic) AS vlez,
       (SELECT IFNULL(-SUM(i.Kolic), 0) FROM DevStavKons i WHERE i.Sifra_Oe = @sifra_oe AND i.Sifra_Art = @sifra_art AND i.VlIzl = 'I'
            AND (@sifra_dok IS NULL OR (i.Sifra_Dok_Vlez = @sifra_dok AND i.Broj_Kons_Vlez = @broj_kons))) AS izlez
FROM DevStavKons r
WHERE r.Sifra_Oe = @sifra_oe AND r.Sifra_Art = @sifra_art AND r.VlIzl = 'V' AND (@sifra_dok IS NULL OR (r.Sifra_Dok = @sifra_dok AND r.Broj_Kons = @broj_kons))
GROUP BY r.Sifra_Art;
