-- Stand-in for SQL Server: procedure sp_PodigniKompenz, a compensation to print (IzvFin.PecKomp): the
-- header and the client as output parameters, then its lines.
SELECT k.Datum_Komp AS Datum_Komp, k.Opis AS Opis, k.Sifra_Kup AS Sifra_Kup, m.ImeKup AS ImeKup, IFNULL(m.Adresa, '') AS Adresa,
       IFNULL(m.SMesto, '') AS Mesto, '' AS Posta, '' AS Ziro, '' AS Banka, IFNULL(m.Danocen, '') AS Danocen,
       IFNULL(m.Telefon, '') AS Telefon, k.Datum_Do AS Datum_Do, k.KtoKup AS KtoKup, k.KtoDob AS KtoDob
FROM Kompenz k LEFT JOIN Komint m ON m.Sifra_Kup = k.Sifra_Kup WHERE k.Broj_Komp = @Broj_Komp;
SELECT s.Broj_Komp, s.Sifra_oe, s.Sifra_dok, s.Broj_dok, s.BrojDok, s.Datum_dok, IFNULL(s.Dolzi, 0) AS Dolzi,
       IFNULL(s.Pobaruva, 0) AS Pobaruva
FROM KompStav s WHERE s.Broj_Komp = @Broj_Komp ORDER BY s.rowid;
