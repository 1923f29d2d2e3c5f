-- Stand-in for SQL Server: procedure sp_Anal_FinDokPlat (IzvFin "AnalFinDokNaplata",
-- a-analfindok_naplata): the buyers' invoices (ANFINDOK, Sifra_Za 1, Dolzi) of the unit, type,
-- period and buyers given, each with what was paid on it (Zatv: the closing payment's date), the
-- days the payment took and the amount paid within each bracket of days (up to @Skala1, @Skala2,
-- .. @Skala6, over); then the totals as the output parameters: @Neto and @DDV the invoices
-- without and with VAT's part, @DenoviNapl the days to payment weighted by the amount,
-- @DenoviFakt the average agreed term, @Vk_Naplata paid, @Vk_Fakt invoiced.
CREATE TEMP TABLE IF NOT EXISTS FinDokPlat (AnID INT, Sifra_Kup TEXT, ImeKup TEXT, Broj_Dok INT, BrojDok TEXT, Datum_Dok TEXT, Rok INT,
    Iznos REAL, DDV REAL, Platil REAL, Denovi REAL);
DELETE FROM FinDokPlat;
INSERT INTO FinDokPlat
SELECT f.AnID, f.Sifra_Kup, COALESCE(m.ImeKup, ''), f.Broj_Dok, f.BrojDok, date(f.Datum_Dok), COALESCE(f.Rok, 0), f.Dolzi,
       COALESCE(f.Danok1, 0) + COALESCE(f.Danok2, 0),
       COALESCE((SELECT SUM(z.Iznos) FROM Zatv z WHERE f.AnID IN (z.AnId1, z.AnId2)), 0),
       (SELECT SUM(z.Iznos * (julianday(date(u.Datum_Dok)) - julianday(date(f.Datum_Dok)))) / NULLIF(SUM(z.Iznos), 0)
        FROM Zatv z JOIN ANFINDOK u ON u.AnID IN (z.AnId1, z.AnId2) AND u.AnID <> f.AnID WHERE f.AnID IN (z.AnId1, z.AnId2))
FROM ANFINDOK f
LEFT JOIN Komint m ON m.Sifra_Kup = f.Sifra_Kup
WHERE f.Sifra_Za = '1' AND f.Dolzi <> 0
  AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE) AND (@Sifra_Dok IS NULL OR f.Sifra_Dok = @Sifra_Dok)
  AND (@Datum_Dok_Od IS NULL OR date(f.Datum_Dok) >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR date(f.Datum_Dok) <= date(@Datum_Dok_Do))
  AND (@Sifra_Kup_Od IS NULL OR f.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR f.Sifra_Kup <= @Sifra_Kup_Do)
  AND (@Tipkup IS NULL OR m.TipKup = @Tipkup) AND (@Sifra_Pat IS NULL OR f.Sifra_Pat = @Sifra_Pat);
SELECT Sifra_Kup, ImeKup, Broj_Dok, BrojDok, Datum_Dok, Rok, ROUND(Iznos, 2) AS Iznos, ROUND(Platil, 2) AS Platil,
       ROUND(Iznos - Platil, 2) AS Dolg, ROUND(Denovi, 1) AS Denovi,
       CASE WHEN Denovi <= @Skala1 THEN Platil ELSE 0 END AS Skala1,
       CASE WHEN Denovi > @Skala1 AND Denovi <= @Skala2 THEN Platil ELSE 0 END AS Skala2,
       CASE WHEN Denovi > @Skala2 AND Denovi <= @Skala3 THEN Platil ELSE 0 END AS Skala3,
       CASE WHEN Denovi > @Skala3 AND Denovi <= @Skala4 THEN Platil ELSE 0 END AS Skala4,
       CASE WHEN Denovi > @Skala4 AND Denovi <= @Skala5 THEN Platil ELSE 0 END AS Skala5,
       CASE WHEN Denovi > @Skala5 AND Denovi <= @Skala6 THEN Platil ELSE 0 END AS Skala6,
       CASE WHEN Denovi > @Skala6 THEN Platil ELSE 0 END AS Skala7
FROM FinDokPlat
ORDER BY Sifra_Kup, Datum_Dok, Broj_Dok;
SELECT ROUND(COALESCE(SUM(Iznos - DDV), 0), 2) AS Neto, ROUND(COALESCE(SUM(DDV), 0), 2) AS DDV,
       ROUND(COALESCE(SUM(Platil * Denovi) / NULLIF(SUM(CASE WHEN Denovi IS NOT NULL THEN Platil END), 0), 0), 2) AS DenoviNapl,
       ROUND(COALESCE(AVG(Rok), 0), 2) AS DenoviFakt, ROUND(COALESCE(SUM(Platil), 0), 2) AS Vk_Naplata,
       ROUND(COALESCE(SUM(Iznos), 0), 2) AS Vk_Fakt
FROM FinDokPlat;
