-- Stand-in for SQL Server: procedure sp_PodigniNaracSite @Sifra_OE, @Sifra_Nar, @Broj_Nar,
-- @Usluzna OUTPUT (IzvMater.Naracka, the printed order of a-naracka_scan): the order's header with
-- its buyer (name, address, city, phone) and point of sale, the order type's title, form and
-- direction (VlIzl), the unit's name; @Usluzna D when every item of the order is a service.
SELECT n.Sifra_oe AS Sifra_OE, COALESCE(o.ImeOrg, '') AS ImeOrg, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar,
       COALESCE(n.Sifra_Kup, '') AS Sifra_Kup, COALESCE(m.ImeKup, '') AS ImeKup, COALESCE(m.Adresa, '') AS Adresa,
       COALESCE(m.Posta, '') AS Posta, COALESCE(m.SMesto, '') AS SMesto, COALESCE(m.Telefon, '') AS Telefon, n.Sifra_Obj AS Sifra_Obj,
       '' AS ImeObj, '' AS OAdresa, '' AS OSMesto, '' AS OTelefon,
       COALESCE(t.Naslov, t.ImeNar, '') AS Naslov, COALESCE(t.Obrazec, '') AS Obrazec, COALESCE(t.VlIzl, 'I') AS VlIzl,
       COALESCE(t.Oznaka_Obrazec, '') AS Oznaka_Obrazec, n.Datum_nar AS Datum_Nar, COALESCE(n.Rok, 0) AS Rok,
       COALESCE(n.Toc200, 0) AS Toc200, COALESCE(n.Kasa, 0) AS Kasa, '' AS Spremil, COALESCE(n.Sifra_Oper, '') AS Sifra_Oper,
       COALESCE(n.Sifra_Opiz, '') AS Sifra_Opiz, COALESCE(n.Sifra_Pat, '') AS Sifra_Pat, '' AS ImePat, COALESCE(n.Sifra_Nivo, '') AS Sifra_Nivo,
       COALESCE(n.Stat_Dok_Nar, '') AS Stat_Dok_Nar, COALESCE(n.Identif_Br, '') AS Identif_Br, COALESCE(n.Smena, '') AS Smena,
       COALESCE(n.TekstPosle, '') AS TekstPosle, n.Datum_Vnes AS Datum_Vnes, COALESCE(n.KojaSmetka, '') AS KojaSmetka, n.Dat_Ocek AS Dat_Ocek
FROM Naracki n
LEFT JOIN Komint m ON m.Sifra_Kup = n.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = n.Sifra_oe
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar AND n.Broj_nar = @Broj_Nar;
SELECT CASE WHEN COUNT(*) > 0 AND SUM(CASE WHEN k.SMatUsl = 'U' THEN 0 ELSE 1 END) = 0 THEN 'D' ELSE 'N' END AS Usluzna
FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
WHERE n.Sifra_oe = @Sifra_OE AND n.Sifra_nar = @Sifra_Nar AND n.Broj_nar = @Broj_Nar;
