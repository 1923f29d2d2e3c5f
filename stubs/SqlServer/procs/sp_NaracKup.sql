-- Stand-in for SQL Server: procedure sp_NaracKup @Sifra_OE, @Sifra_Nar, @Sifra_Kup, @Datum_Nar, @Datum_Od,
-- @Datum_Do, @Broj_Nar OUTPUT (a-obr-narac-kup, ObrNaracKup): a new order of the unit and type for the
-- buyer, dated @Datum_Nar, with the articles the unit sold to the buyer in the period (quantity sold,
-- average price); its number is the next one of the unit and type. 0 when the buyer bought nothing.
INSERT INTO Naracki (Sifra_oe, Sifra_nar, Broj_nar, Sifra_Kup, Datum_nar, Toc200, DanDokCena, DanMagCena, Kurs, Stat_Nar)
SELECT CAST(@Sifra_OE AS INTEGER), CAST(@Sifra_Nar AS INTEGER),
       IFNULL((SELECT MAX(Broj_nar) FROM Naracki WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER)), 0) + 1,
       @Sifra_Kup, @Datum_Nar,
       (SELECT SUM(s.Kolic * s.DokCena) FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
        WHERE d.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND d.Sifra_Kup = @Sifra_Kup AND d.VlIzl = 'I'
          AND date(d.Datum_dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)), 'D', 'N', 1, 'N'
WHERE EXISTS (SELECT 1 FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
              WHERE d.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND d.Sifra_Kup = @Sifra_Kup AND d.VlIzl = 'I'
                AND date(d.Datum_dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do));
INSERT INTO StaNaracki (NarID, RBr, Sifra_Art, Kolic, DokCena, MagCena, POsn, PTar, Uces, DanDokCena, DanMagCena, ImeMat, EdMera)
SELECT o.NarID, ROW_NUMBER() OVER (ORDER BY s.Sifra_Art), s.Sifra_Art, SUM(s.Kolic), SUM(s.Kolic * s.DokCena) / SUM(s.Kolic),
       MAX(s.MagCena), MAX(s.POsn), MAX(s.PTar), 0, 'D', 'N', a.ImeArt, a.EdMera
FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
JOIN (SELECT MAX(NarID) AS NarID FROM Naracki WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER)
      AND Sifra_Kup = @Sifra_Kup) o
WHERE d.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND d.Sifra_Kup = @Sifra_Kup AND d.VlIzl = 'I'
  AND date(d.Datum_dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
  AND NOT EXISTS (SELECT 1 FROM StaNaracki x WHERE x.NarID = o.NarID)
GROUP BY s.Sifra_Art;
SELECT CASE WHEN EXISTS (SELECT 1 FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
              WHERE d.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND d.Sifra_Kup = @Sifra_Kup AND d.VlIzl = 'I'
                AND date(d.Datum_dok) BETWEEN date(@Datum_Od) AND date(@Datum_Do))
       THEN (SELECT MAX(Broj_nar) FROM Naracki WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER))
       ELSE 0 END AS Broj_Nar;
