-- Stand-in for SQL Server: procedure sp_Citaj_PopZal @Celosen (a-rpopis): the counted quantities
-- (##TmpLPop) against the book stock (##TmpZal) per article, with the stock's price (the
-- article's wholesale price for one not in stock) and its tariff. A partial count (@Celosen not
-- 'D') covers the counted articles only; a full one every article in stock as well.
SELECT a.Sifra_Art, a.KontrSer, IFNULL(z.Cena, k.DogCena) AS Cena, NULL AS DanCena,
       IFNULL((SELECT SUM(l.Popis) FROM [##TmpLPop] l WHERE l.Sifra_Art = a.Sifra_Art AND l.KontrSer = a.KontrSer), 0) AS Popis,
       IFNULL(z.KnigSost, 0) AS KnigSost, IFNULL(t.ProcOsn, 0) AS POsn, IFNULL(k.Sifra_Tar, '') AS Sifra_Tar
FROM (SELECT Sifra_Art, KontrSer FROM [##TmpLPop]
      UNION SELECT Sifra_Art, '' FROM [##TmpZal] WHERE @Celosen = 'D') a
     LEFT JOIN [##TmpZal] z ON z.Sifra_Art = a.Sifra_Art AND a.KontrSer = ''
     LEFT JOIN KatArt k ON k.Sifra_Art = a.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
ORDER BY a.Sifra_Art;
