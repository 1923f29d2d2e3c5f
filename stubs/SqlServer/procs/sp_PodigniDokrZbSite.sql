-- Stand-in for SQL Server: procedure sp_PodigniDokrZbSite, the header of one collective invoice to
-- print (a type with Dali_Accru D: a-ispfakt/a-matdok IzvMater.FakturaKalkulacija, "Tovaren list"
-- IzvMater.TovarenList, "Kom dok hrana" IzvMater.KomercDokHrana, a-pregl-zbdok's prints): the DokrZb
-- row of @Sifra_OE, @Sifra_Dok, @Broj_Dok with the columns sp_PodigniDokrSite gives a document:
-- the client, the unit, the type's titles, the carrier; the collective invoice is outgoing (VlIzl I),
-- its due days Rok, its print form SpecFormaPec.
SELECT z.DokrZbID AS DokrId, z.Sifra_OE, z.Sifra_Dok, z.Broj_Dok, z.Datum_Dok, z.Datum_Ispor, z.Datum_Dok AS Datum_Vnes,
       IFNULL(z.Rok_Dosp, 0) AS Rok, 0 AS Plat_PerDan, z.Sifra_Kup, z.Sifra_Obj, z.Sifra_Pat, z.Sifra_Prev,
       IFNULL(z.Kasa, 0) AS Kasa, 0 AS KasaPoDDV, IFNULL(z.Toc200, 0) AS Toc200, 0 AS Marza, IFNULL(z.Danok1, 0) AS Danok1,
       IFNULL(z.Danok2, 0) AS Danok2, z.Kto, IFNULL(z.Identif_Br, '') AS Identif_Br, IFNULL(z.Opis, '') AS Opis,
       IFNULL(z.KojaSmetka, '') AS KojaSmetka, IFNULL(z.SpecFormaPec, '') AS Spec_Forma_Pec, 'I' AS VlIzl,
       IFNULL(t.Sifra_Za, '1') AS Sifra_Za, NULL AS Sifra_Prim, NULL AS Imadodatna, '' AS Ispratnica, '' AS SerBr,
       '' AS AltBroj, '' AS DogBr, '' AS Spremil, '' AS TekstPosle, '' AS TekstPred, '' AS Usluzna, NULL AS Sifra_Mest,
       NULL AS Sifra_Nivo, NULL AS Sifra_OeNar, NULL AS Sifra_Nar, NULL AS Broj_Nar, '' AS Izrab_Nar, NULL AS Sifra_Mas,
       IFNULL(m.ImeKup, '') AS ImeKup, IFNULL(m.ImeKup2, '') AS ImeKup2, IFNULL(m.Alt_ImeKup, '') AS Alt_ImeKup,
       IFNULL(m.Adresa, '') AS Adresa, IFNULL(m.SMesto, '') AS SMesto, IFNULL(m.Posta, '') AS Posta, IFNULL(m.Zemja, '') AS Zemja,
       IFNULL(m.Telefon, '') AS Telefon, IFNULL(m.Danocen, '') AS Danocen, IFNULL(m.MatBr, '') AS MatBr,
       IFNULL(m.Kontakt, '') AS Kontakt, IFNULL(m.DogovorBroj, '') AS DogovorBroj, IFNULL(m.Sopstvenik, '') AS Sopstvenik,
       IFNULL(m.Ziro, '') AS Smetka, IFNULL(m.Banka, '') AS Banka,
       o.ImeOrg AS ImeOrg, IFNULL(o.OrgAdresa, '') AS OAdresa, IFNULL(o.OrgGrad, '') AS OSMesto, IFNULL(o.OrgPosta, '') AS OPosta,
       '' AS ImePrim, IFNULL(o.MestoIsporaka, '') AS MestoIsporaka,
       IFNULL(t.NaslovDok, t.ImeDok) AS NaslovDok, IFNULL(t.NaslovIspr, IFNULL(t.NaslovDok, t.ImeDok)) AS NaslovIspr,
       '' AS ImeObj, '' AS ImeNivo, IFNULL(p.ImePrev, '') AS ImePrev, IFNULL(p.Vozilo, '') AS Vozilo,
       (SELECT IFNULL(group_concat(d.Sifra_dok || '/' || d.Broj_dok, ', '), '') FROM DokrZbSta s JOIN Dokr d ON d.DokrID = s.DokrID
         WHERE s.Sifra_OE = z.Sifra_OE AND s.Sifra_Dok = z.Sifra_Dok AND s.Broj_Dok = z.Broj_Dok) AS Opis_Ispratnici,
       '' AS Sifra_Oper, '' AS Sifra_Opiz, 0 AS TezinaAmb
FROM DokrZb z
LEFT JOIN Komint m ON m.Sifra_Kup = z.Sifra_Kup
LEFT JOIN OrgEd o ON o.Sifra_OE = z.Sifra_OE
LEFT JOIN TipDok t ON t.Sifra_dok = z.Sifra_Dok
LEFT JOIN Prevoznik p ON p.Sifra_Prev = z.Sifra_Prev
WHERE z.Sifra_OE = @Sifra_OE AND z.Sifra_Dok = @Sifra_Dok AND z.Broj_Dok = @Broj_Dok
ORDER BY z.DokrZbID DESC LIMIT 1;
