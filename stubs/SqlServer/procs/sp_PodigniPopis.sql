-- Stand-in for SQL Server: procedure sp_PodigniPopis @Sifra_OE, @Datum, the stock-count header of
-- a unit on a day, with the name of its shortage document type (ImeDok).
SELECT p.IDPopis, p.Sifra_Oe AS Sifra_OE, p.Datum, IFNULL(p.Opis, '') AS Opis, IFNULL(p.Celosen, '') AS Celosen,
       IFNULL(p.Zatvoren, '') AS Zatvoren, IFNULL(p.Izmenet, '') AS Izmenet, p.Sifra_dokK, p.Sifra_dokV,
       IFNULL(p.Broj_dok_k, 0) AS Broj_dok_k, IFNULL(p.Broj_dok_v, 0) AS Broj_dok_v, IFNULL(t.Imedok, '') AS ImeDok, p.Sifra_Kup
FROM Popis p LEFT JOIN TipDok t ON t.Sifra_dok = p.Sifra_dokK
WHERE p.Sifra_Oe = CAST(@Sifra_OE AS INTEGER) AND date(p.Datum) = date(@Datum);
