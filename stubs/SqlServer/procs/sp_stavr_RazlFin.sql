-- Stand-in for SQL Server: procedure sp_stavr_RazlFin (a-kartart "Po nabceni" and "Metg",
-- IzvMater.KartArtNabCeni: the subreport of financial differences on the card at purchase prices):
-- the financial differences (RazlFin) of article @Sifra_Art in unit @Sifra_OE (or those of the
-- unit group @KoiOE; all when both are null) dated up to @Datum_Dok_Do, an entry's amount in Vr_Vlez and an
-- exit's in Vr_Izlez, with the tax of its rate when @SoDanok is 'D'; outputs @PrethRazlVlez and
-- @PrethRazlIzlez, the same sums before @Datum_Dok_Od (NULL when there are none). With the journal
-- dates @Datum_Nal_Od/@Datum_Nal_Do only differences booked (Nalozi of Sifra_nal/Broj_nal) up to
-- @Datum_Nal_Do count, those booked before @Datum_Nal_Od in the outputs.
DROP TABLE IF EXISTS temp.RazlFinArt;
CREATE TEMP TABLE RazlFinArt AS
SELECT r.Datum_Dok, r.Broj_RazlFin, r.Sifra_oe AS Sifra_OE, r.VlIzl,
       IFNULL(r.Iznos_Razl, 0) * CASE WHEN @SoDanok = 'D' THEN 1 + IFNULL(r.POsn, 0) / 100.0 ELSE 1 END AS Iznos,
       @Datum_Dok_Od IS NOT NULL AND date(r.Datum_Dok) < date(@Datum_Dok_Od)
         OR (@Datum_Nal_Od IS NOT NULL AND (SELECT date(n.Datum_Nal) FROM Nalozi n WHERE n.Sifra_Nal = r.Sifra_nal AND n.Broj_Nal = r.Broj_nal) < date(@Datum_Nal_Od)) AS Pred
FROM RazlFin r
WHERE r.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR r.Sifra_oe = @Sifra_OE) AND (@KoiOE IS NULL OR r.Sifra_oe IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Dok_Do IS NULL OR date(r.Datum_Dok) <= date(@Datum_Dok_Do))
  AND (@Datum_Nal_Od IS NULL AND @Datum_Nal_Do IS NULL OR (SELECT date(n.Datum_Nal) FROM Nalozi n WHERE n.Sifra_Nal = r.Sifra_nal AND n.Broj_Nal = r.Broj_nal) <= date(IFNULL(@Datum_Nal_Do, '9999-12-31')));
SELECT Datum_Dok, Broj_RazlFin, Sifra_OE, VlIzl,
       ROUND(CASE WHEN VlIzl = 'V' THEN Iznos ELSE 0 END, 2) AS Vr_Vlez, ROUND(CASE WHEN VlIzl = 'I' THEN Iznos ELSE 0 END, 2) AS Vr_Izlez
FROM RazlFinArt WHERE NOT Pred ORDER BY Datum_Dok, Broj_RazlFin;
SELECT ROUND(SUM(CASE WHEN VlIzl = 'V' THEN Iznos END), 4) AS PrethRazlVlez, ROUND(SUM(CASE WHEN VlIzl = 'I' THEN Iznos END), 4) AS PrethRazlIzlez
FROM RazlFinArt WHERE Pred;
DROP TABLE temp.RazlFinArt;
