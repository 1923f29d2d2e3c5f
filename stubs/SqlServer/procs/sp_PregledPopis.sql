-- Stand-in for SQL Server: procedure sp_PregledPopis @Sifra_OE, @Datum (a-preg_popisi, report
-- crPrPopis): the stock-count headers of a unit on a day (NULL for all) with their sheets and
-- counted lines, and the shortage / surplus documents made when they were closed.
SELECT p.IDPopis, p.Sifra_Oe AS Sifra_OE, IFNULL(o.ImeOrg, '') AS ImeOrg, p.Datum, IFNULL(p.Opis, '') AS Opis,
       IFNULL(p.Celosen, '') AS Celosen, IFNULL(p.Zatvoren, '') AS Zatvoren, IFNULL(p.Izmenet, '') AS Izmenet,
       (SELECT COUNT(DISTINCT l.Broj) FROM LPopis l WHERE l.IDPopis = p.IDPopis) AS BrListi,
       (SELECT COUNT(*) FROM LPopis l WHERE l.IDPopis = p.IDPopis) AS BrStavki,
       p.Sifra_dokK, IFNULL(p.Broj_dok_k, 0) AS Broj_dok_k, p.Sifra_dokV, IFNULL(p.Broj_dok_v, 0) AS Broj_dok_v
FROM Popis p LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe
WHERE (@Sifra_OE IS NULL OR p.Sifra_Oe = @Sifra_OE) AND (@Datum IS NULL OR date(p.Datum) = date(@Datum))
ORDER BY p.Sifra_Oe, p.Datum;
