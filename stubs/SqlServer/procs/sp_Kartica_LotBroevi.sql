-- Stand-in for SQL Server: procedure sp_Kartica_LotBroevi (IzvProizvodstvo.KarticaNaLot, a-kart_nalot):
-- the card of a lot: every stored document item (Stavr) with lot @LotBroj in the unit, article and
-- date range, with its document, client, quantity in or out and the lot's running balance.
SELECT d.Datum_dok AS Datum_Dok, d.Sifra_oe AS Sifra_OE, d.Sifra_dok AS Sifra_Dok, d.Broj_dok AS Broj_Dok, d.Sifra_Kup, k.ImeKup,
       s.Sifra_Art, a.ImeArt, s.LotBr, CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez, CASE WHEN d.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       SUM(CASE WHEN d.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) OVER (ORDER BY d.Datum_dok, d.DokrID, s.RBr) AS Saldo
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE s.LotBr = @LotBroj AND (@Sifra_Oe IS NULL OR d.Sifra_oe = @Sifra_Oe) AND (@Sifra_Art IS NULL OR s.Sifra_Art = @Sifra_Art)
  AND (@Datum_Od IS NULL OR d.Datum_dok >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR d.Datum_dok < date(@Datum_Do, '+1 day'))
ORDER BY d.Datum_dok, d.DokrID, s.RBr;
