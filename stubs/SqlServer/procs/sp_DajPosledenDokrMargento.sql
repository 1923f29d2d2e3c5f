-- Stand-in for SQL Server: procedure sp_DajPosledenDokrMargento (ObrMargento, the document screen's
-- "Margento" button with Konfig.xml DaliMargento D): the last document entered in unit @Sifra_OE (Dokr,
-- latest Datum_Vnes, then DokrID): the seconds since it was entered (Sekundi), its total in whole units
-- (Vrednost), its DokrId and whether its points were used (MargentoDokr.Iskoristena, 'N' when not).
SELECT CAST(strftime('%s', 'now', 'localtime') - strftime('%s', COALESCE(d.Datum_Vnes, d.Datum_dok)) AS INT) AS Sekundi,
       CAST(IFNULL(d.Toc200, 0) AS INT) AS Vrednost, d.DokrID AS DokrId, IFNULL(m.Iskoristena, 'N') AS Iskoristena
FROM Dokr d LEFT JOIN MargentoDokr m ON m.DokrID = d.DokrID
WHERE d.Sifra_oe = CAST(@Sifra_OE AS INT)
ORDER BY COALESCE(d.Datum_Vnes, d.Datum_dok) DESC, d.DokrID DESC LIMIT 1;
