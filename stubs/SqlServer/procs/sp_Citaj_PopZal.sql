-- Stand-in for SQL Server: procedure sp_Citaj_PopZal @Celosen (a-rpopis): the counted quantities
-- (##TmpLPop) against the book stock (##TmpZal) per article, colour and size, with the stock's price
-- (the article's wholesale price for one not in stock) and its tariff. A partial count (@Celosen not
-- 'D') covers the counted articles only; a full one every article in stock as well. The book stock
-- stands under a blank serial number, colour and size.
SELECT a.Sifra_Art, a.KontrSer, a.Sifra_Boja, a.Sifra_Velic, IFNULL(z.Cena, k.DogCena) AS Cena, NULL AS DanCena,
       IFNULL((SELECT SUM(l.Popis) FROM [##TmpLPop] l WHERE l.Sifra_Art = a.Sifra_Art AND l.KontrSer = a.KontrSer
               AND l.Sifra_Boja = a.Sifra_Boja AND l.Sifra_Velic = a.Sifra_Velic), 0) AS Popis,
       IFNULL(z.KnigSost, 0) AS KnigSost, IFNULL(t.ProcOsn, 0) AS POsn, IFNULL(k.Sifra_Tar, '') AS Sifra_Tar
FROM (SELECT Sifra_Art, KontrSer, Sifra_Boja, Sifra_Velic FROM [##TmpLPop]
      UNION SELECT Sifra_Art, '', '', '' FROM [##TmpZal] WHERE @Celosen = 'D') a
     LEFT JOIN [##TmpZal] z ON z.Sifra_Art = a.Sifra_Art AND a.KontrSer = '' AND a.Sifra_Boja = '' AND a.Sifra_Velic = ''
     LEFT JOIN KatArt k ON k.Sifra_Art = a.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
ORDER BY a.Sifra_Art, a.Sifra_Boja, a.Sifra_Velic;
