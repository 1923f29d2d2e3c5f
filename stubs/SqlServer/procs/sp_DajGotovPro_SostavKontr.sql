-- Stand-in for SQL Server: procedure sp_DajGotovPro_SostavKontr, the recipes stored for a finished
-- article (UnvRokKontr.ResiKontrolenBrojRecept lists KontrSer with its Receptura text to choose).
SELECT KontrSer, 'Za ' || CAST(MAX(Za_Kolku) AS TEXT) || ' od ' || strftime('%d.%m.%Y', MAX(Datum_Sostav)) AS Receptura
FROM SostavKontr WHERE Sifra_Art = @Sifra_Art GROUP BY KontrSer ORDER BY KontrSer;
