-- Stand-in for SQL Server: procedure sp_PresmMargentPoeniAgenc (ObrMargento.PresmPari): @Pari, the amount
-- of document @DokrID the loyalty points are collected on: its items' value with tax after discount, in
-- whole units (0 for a document whose points were already used, MargentoDokr).
SELECT CASE WHEN EXISTS (SELECT 1 FROM MargentoDokr WHERE DokrID = @DokrID AND Iskoristena = 'D') THEN 0
            ELSE CAST(IFNULL((SELECT SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena, 0) * (1 - IFNULL(s.Uces, 0) / 100.0)
                      * CASE WHEN s.DanDokCena = 'D' THEN 1 ELSE 1 + IFNULL(s.POsn, 0) / 100.0 END) FROM Stavr s WHERE s.DokrID = @DokrID), 0) AS INT) END AS Pari;
