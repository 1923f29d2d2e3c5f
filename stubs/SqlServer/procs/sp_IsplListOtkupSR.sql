-- Stand-in for SQL Server: procedure sp_IsplListOtkupSR @Sifra_OE, @Sifra_Dok, @Broj_Dok and the seller's
-- OUTPUT parameters (a-pec_presm_otkup in a site of Konfig drzava 'SR'; IzvProizvodstvo.PecPresmOtkupSR):
-- the purchase list of the document: each item (Stavr) with its quantity, price (the document price,
-- DokCena, or Cena), value, the tariff's rate, tax and total; on every row the seller (the document's
-- client: code, name, address, place, tax number, its certificate number Brizjava and giro account)
-- and the document's date, which set the outputs @Sifra_Kup .. @Datum_Dok.
SELECT d.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto AS Smesto, k.Danocen, k.Brizjava AS BrojResenie, k.Ziro AS ZiroSka,
       d.Datum_dok AS Datum_Dok, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic,
       COALESCE(NULLIF(s.DokCena, 0), s.Cena) AS Cena,
       ROUND(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena), 2) AS Iznos,
       COALESCE(t.ProcOsn, 0) AS ProcDanok,
       ROUND(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * COALESCE(t.ProcOsn, 0) / 100.0, 2) AS Danok,
       ROUND(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 + COALESCE(t.ProcOsn, 0) / 100.0), 2) AS Vkupno
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.sifra_tar
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY s.RBr, s.DokID;
