-- Stand-in for SQL Server: procedure sp_StavkiPoDokSoKontr, the identification cards of a document's
-- material (a-kalk "Identif kart" for a unit with expiry control, OrgEd.DaliRokKontr D:
-- IzvMater.PecIdentifKart): one row per item of @Sifra_OE/@Sifra_Dok/@Broj_Dok with its control
-- series (Stavr.KontrSer), the article's name and unit, the quantity and the document's date and
-- supplier or client, in the items' order.
SELECT s.RBr, s.Sifra_Art, k.ImeArt, k.EdMera AS SEdMera, s.Kolic, IFNULL(s.KontrSer, '') AS KontrSer, IFNULL(s.LotBr, '') AS LotBr,
       s.DokCena, d.Datum_dok AS Datum_Dok, d.Sifra_Kup, IFNULL(m.ImeKup, '') AS ImeKup, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok,
       d.Broj_dok AS Broj_Dok
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Komint m ON m.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_oe = @Sifra_OE AND d.Sifra_dok = @Sifra_Dok AND d.Broj_dok = @Broj_Dok
  AND (@Sifra_Prim IS NULL OR d.Sifra_Prim = @Sifra_Prim)
ORDER BY s.RBr, s.DokID;
