-- Stand-in for SQL Server: procedure sp_OtkupnaBeleska @Sifra_Oe, @Sifra_Dok, @Broj_Dok (a-otkup's print,
-- and a-kalk's "Otkupna beleska" in the sites that have it; IzvOtkup.OtkupnaBeleska): the purchase
-- note of the document: the seller (the document's client, with address and tax number), and each
-- item (Stavr) with its quantity, price (the document price, DokCena, or Cena), value, the tariff's
-- rate and tax on it and the total.
SELECT d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Datum_dok AS Datum_Dok,
       d.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto, k.Danocen, s.RBr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Kolic,
       COALESCE(NULLIF(s.DokCena, 0), s.Cena) AS Cena,
       ROUND(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena), 2) AS Iznos,
       COALESCE(t.ProcOsn, 0) AS ProcDanok,
       ROUND(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * COALESCE(t.ProcOsn, 0) / 100.0, 2) AS Danok,
       ROUND(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 + COALESCE(t.ProcOsn, 0) / 100.0), 2) AS Vkupno
FROM Dokr d JOIN Stavr s ON s.DokrID = d.DokrID
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.sifra_tar
WHERE d.Sifra_oe = @Sifra_Oe AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
ORDER BY s.RBr, s.DokID;
