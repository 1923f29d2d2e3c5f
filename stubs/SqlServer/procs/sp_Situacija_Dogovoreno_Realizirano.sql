-- Stand-in for SQL Server: procedure sp_Situacija_Dogovoreno_Realizirano (a-pregl-dog-realiz,
-- IzvMater.PregDogovReal "P"): per project (Proekt; @Broj_Proekt one of them) and article, what its
-- orders agreed (Naracki / StaNaracki with the project's Broj_Proekt) against what its outgoing documents
-- realized (Dokr / Stavr with Broj_Proekt), quantity and value, up to @Datum_Do (all dates without it).
WITH Dog AS (
    SELECT n.Broj_Proekt, s.Sifra_Art, SUM(s.Kolic) AS Kolic, SUM(s.Kolic * s.DokCena) AS Iznos
    FROM StaNaracki s JOIN Naracki n ON n.NarID = s.NarID
    WHERE IFNULL(n.Broj_Proekt, '') <> '' AND (@Datum_Do IS NULL OR date(n.Datum_nar) <= date(@Datum_Do))
    GROUP BY n.Broj_Proekt, s.Sifra_Art),
Real AS (
    SELECT d.Broj_Proekt, s.Sifra_Art, SUM(s.Kolic) AS Kolic, SUM(s.Kolic * s.DokCena * (1 - IFNULL(s.Uces, 0) / 100.0)) AS Iznos
    FROM Stavr s JOIN Dokr d ON d.DokrID = s.DokrID
    WHERE IFNULL(d.Broj_Proekt, '') <> '' AND d.VlIzl = 'I' AND (@Datum_Do IS NULL OR date(d.Datum_dok) <= date(@Datum_Do))
    GROUP BY d.Broj_Proekt, s.Sifra_Art),
K AS (SELECT Broj_Proekt, Sifra_Art FROM Dog UNION SELECT Broj_Proekt, Sifra_Art FROM Real)
SELECT K.Broj_Proekt, p.ImeProekt, K.Sifra_Art, a.ImeArt,
       IFNULL(Dog.Kolic, 0) AS Dog_Kolic, IFNULL(Dog.Iznos, 0) AS Dog_Iznos,
       IFNULL(Real.Kolic, 0) AS Real_Kolic, IFNULL(Real.Iznos, 0) AS Real_Iznos,
       IFNULL(Dog.Kolic, 0) - IFNULL(Real.Kolic, 0) AS Ostanato_Kolic
FROM K
JOIN Proekt p ON p.Broj_Proekt = K.Broj_Proekt
LEFT JOIN KatArt a ON a.Sifra_Art = K.Sifra_Art
LEFT JOIN Dog ON Dog.Broj_Proekt = K.Broj_Proekt AND Dog.Sifra_Art = K.Sifra_Art
LEFT JOIN Real ON Real.Broj_Proekt = K.Broj_Proekt AND Real.Sifra_Art = K.Sifra_Art
WHERE @Broj_Proekt IS NULL OR CAST(K.Broj_Proekt AS INTEGER) = CAST(@Broj_Proekt AS INTEGER)
ORDER BY K.Broj_Proekt, K.Sifra_Art;
