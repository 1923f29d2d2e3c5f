-- Stand-in for SQL Server: procedure sp_Promet_Tarifi_Podelba1 (IzvMater.PromTar.vb PromTar; a-promtar for
-- the output ledger, "I": the subreport "Podelba 1" under the turnover by tax rate): the items of the
-- stored documents (view AnalStavr) split by the articles' first division (KatArt.sifra_drg →
-- DrgPodel.Sifra_drg1 → DrgPodel1) and, with @PoTarifi D, by tax rate: number of documents, value
-- without tax, discount, tax and value with tax. Filters: direction @VlIzl, unit @Sifra_OE (or the
-- list @KoiOE), document type, journal type (@KFSifra_Nal D: every one but @Sifra_Nal), document dates,
-- number ranges, client, agent and Sifra_Za when given; journal dates @Datum_Nal_Od/@Datum_Nal_Do: only
-- the documents booked in a journal (Nalozi of Sifra_nal/Broj_nal) dated between them.
SELECT CASE WHEN @PoTarifi = 'D' THEN s.PTar END AS PTar, CASE WHEN @PoTarifi = 'D' THEN s.POsn END AS POsn,
       IFNULL(p.Sifra_drg1, '') AS Sifra_Drg1, IFNULL(p1.Ime_drg1, '') AS Ime_Drg1,
       COUNT(DISTINCT s.DokrID) AS BrDok, SUM(s.Iznos) AS Iznos, SUM(s.Rabat) AS Rabat, SUM(s.Danok) AS Danok,
       SUM(s.Iznos) + SUM(s.Danok) AS IznosSoDanok
FROM AnalStavr s
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN DrgPodel p ON p.Sifra_Drg = a.sifra_drg
LEFT JOIN DrgPodel1 p1 ON p1.Sifra_Drg1 = p.Sifra_drg1
WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@VlIzl IS NULL OR s.VlIzl = @VlIzl) AND (@Sifra_Dok IS NULL OR s.Sifra_Dok = @Sifra_Dok)
  AND (@Sifra_Nal IS NULL OR (IFNULL(@KFSifra_Nal, 'N') <> 'D' AND s.Sifra_Nal = @Sifra_Nal) OR (@KFSifra_Nal = 'D' AND IFNULL(s.Sifra_Nal, -1) <> @Sifra_Nal))
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= date(@Datum_Dok_Od)) AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok < date(@Datum_Dok_Do, '+1 day'))
  AND (@Broj_Dok_Od IS NULL OR s.Broj_Dok >= @Broj_Dok_Od) AND (@Broj_Dok_Do IS NULL OR s.Broj_Dok <= @Broj_Dok_Do)
  AND (@Broj_Nal_Od IS NULL OR s.Broj_Nal >= @Broj_Nal_Od) AND (@Broj_Nal_Do IS NULL OR s.Broj_Nal <= @Broj_Nal_Do)
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Prim IS NULL OR s.Sifra_Prim = @Sifra_Prim)
  AND (@Sifra_Za IS NULL OR s.Sifra_Za = @Sifra_Za) AND (@Sifra_Pat IS NULL OR s.Sifra_Pat = @Sifra_Pat)
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR EXISTS (SELECT 1 FROM Nalozi n WHERE n.Sifra_Nal = s.Sifra_Nal AND n.Broj_Nal = s.Broj_Nal
       AND (@Datum_Nal_Od IS NULL OR date(n.Datum_Nal) >= date(@Datum_Nal_Od)) AND (@Datum_Nal_Do IS NULL OR date(n.Datum_Nal) <= date(@Datum_Nal_Do))))
GROUP BY CASE WHEN @PoTarifi = 'D' THEN s.POsn END, CASE WHEN @PoTarifi = 'D' THEN s.PTar END, p.Sifra_drg1
ORDER BY POsn DESC, Sifra_Drg1;
