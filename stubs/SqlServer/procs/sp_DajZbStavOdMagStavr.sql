-- Stand-in for SQL Server: procedure sp_DajZbStavOdMagStavr (a-lpopis "Prevzemi" for a unit that
-- keeps lots, MaskLPopis.NapolniArtikliOdDokrID; the documents' takeovers of MaskDokr, MaskDevFra,
-- MaskDevKalk): the warehouse items (MagStavr) of the material document @DokrID summed per
-- article, in the order of their first item.
SELECT Sifra_Art, SUM(ABS(Kolic)) AS Kolic FROM MagStavr WHERE DokrID = @DokrID
GROUP BY Sifra_Art ORDER BY MIN(Rbr), MIN(MagStavrID);
