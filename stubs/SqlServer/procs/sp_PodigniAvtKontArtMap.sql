-- Stand-in for SQL Server: procedure sp_PodigniAvtKontArtMap (BazaAvtKontArtMap): which account an
-- article's account posts to under each automatic accounting rule's account, with the names.
SELECT m.Kto_Anal_OdAvtKont, IFNULL(a.ImeAnal, '') AS ImeKtoAvtKont, m.Kto_Anal_Art, IFNULL(r.ImeAnal, '') AS ImeKtoArt,
       m.Kto_Anal_Kniz, IFNULL(n.ImeAnal, '') AS ImeKtoKniz
FROM AvtKontArtMap m LEFT JOIN Anal a ON a.Kto_Anal = m.Kto_Anal_OdAvtKont LEFT JOIN Anal r ON r.Kto_Anal = m.Kto_Anal_Art
LEFT JOIN Anal n ON n.Kto_Anal = m.Kto_Anal_Kniz
ORDER BY m.Kto_Anal_OdAvtKont, m.Kto_Anal_Art;
