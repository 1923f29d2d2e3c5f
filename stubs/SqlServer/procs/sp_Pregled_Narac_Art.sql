-- Stand-in for SQL Server: procedure sp_Pregled_Narac_Art, the items of stored orders (Naracki,
-- StaNaracki) by article (PecEtik: the labels of an order, a-pec_lab_ponar): per item the article's
-- code, barcode (Nomen), names, tax rate, pack size (ImaKomerc), quantity and the order's price
-- (DokCena, DanDokCena); @DajTekCena 'D' also gives the catalog's current retail price (CenaTekovna,
-- with tax). Filters: order type, unit (@Sifra_OE or the list @KoiOE), number and date ranges, client
-- and the type's direction (@VlIzl); @Podred 'R' orders by the item's line, otherwise by article. Named only:
-- @Alt_Ime2 (sent by PodgPecEtik2's order labels, which no menu code opens: PecLabPoNar gets "").
SELECT n.Sifra_oe AS Sifra_OE, n.Sifra_nar AS Sifra_Nar, n.Broj_nar AS Broj_Nar, s.RBr, s.Sifra_Art,
       IFNULL(a.Nom, '') AS Nomen, a.ImeArt, IFNULL(a.ImeArt2, '') AS ImeArt2, IFNULL(s.POsn, 0) AS POsn, IFNULL(a.ImaKomerc, 0) AS ImaKomerc,
       s.Kolic, s.DokCena, IFNULL(s.DanDokCena, 'N') AS DanDokCena,
       CASE WHEN @DajTekCena = 'D' THEN IFNULL(a.MalCena, 0) END AS CenaTekovna, 'D' AS DanCenatek
FROM Naracki n
JOIN StaNaracki s ON s.NarID = n.NarID
LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN TipNarac t ON t.Sifra_Nar = n.Sifra_nar
WHERE (@Sifra_Nar IS NULL OR n.Sifra_nar = @Sifra_Nar)
  AND (@Sifra_OE IS NULL OR n.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || n.Sifra_oe || ',%')
  AND (@Broj_Nar_Od IS NULL OR n.Broj_nar >= @Broj_Nar_Od) AND (@Broj_Nar_Do IS NULL OR n.Broj_nar <= @Broj_Nar_Do)
  AND (@Datum_Nar_Od IS NULL OR n.Datum_nar >= date(@Datum_Nar_Od)) AND (@Datum_Nar_Do IS NULL OR n.Datum_nar < date(@Datum_Nar_Do, '+1 day'))
  AND (@Sifra_Kup IS NULL OR n.Sifra_Kup = @Sifra_Kup) AND (@VlIzl IS NULL OR t.VlIzl = @VlIzl)
ORDER BY n.Sifra_oe, n.Sifra_nar, n.Broj_nar, CASE WHEN @Podred = 'R' THEN s.RBr END, s.Sifra_Art, s.RBr;
