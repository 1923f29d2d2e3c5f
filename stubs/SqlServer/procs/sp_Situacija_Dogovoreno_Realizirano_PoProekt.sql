-- Stand-in for SQL Server: procedure sp_Situacija_Dogovoreno_Realizirano_PoProekt (a-spec-dog-realiz,
-- IzvMater.PregDogovReal "S"): one row a project (Proekt) with the value its orders agreed (Naracki with
-- its Broj_Proekt) and the value its outgoing documents realized (Dokr with Broj_Proekt) up to @Datum_Do
-- (all dates without it), and the share realized.
WITH Dog AS (
    SELECT n.Broj_Proekt, SUM(s.Kolic * s.DokCena) AS Iznos FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID
    WHERE IFNULL(n.Broj_Proekt, '') <> '' AND (@Datum_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Do))
    GROUP BY n.Broj_Proekt),
Real AS (
    SELECT d.Broj_Proekt, SUM(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0)) AS Iznos FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE IFNULL(d.Broj_Proekt, '') <> '' AND d.VlIzl = 'I' AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
    GROUP BY d.Broj_Proekt)
SELECT p.Broj_Proekt, p.ImeProekt, p.Sifra_Kup, k.ImeKup, IFNULL(Dog.Iznos, 0) AS Dog_Iznos, IFNULL(Real.Iznos, 0) AS Real_Iznos,
       CASE WHEN IFNULL(Dog.Iznos, 0) = 0 THEN 0 ELSE ROUND(100.0 * IFNULL(Real.Iznos, 0) / Dog.Iznos, 2) END AS Proc_Real
FROM Proekt p
LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
LEFT JOIN Dog ON Dog.Broj_Proekt = p.Broj_Proekt
LEFT JOIN Real ON Real.Broj_Proekt = p.Broj_Proekt
WHERE Dog.Iznos IS NOT NULL OR Real.Iznos IS NOT NULL
ORDER BY p.Broj_Proekt;
