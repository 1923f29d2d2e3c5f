-- Stand-in for SQL Server: procedure sp_stavr_prom_art_nab, the opening balance of the item card at
-- purchase prices (a-kartart "Po nabceni" and "Metg", IzvMater.KartArtNabCeni): outputs @Vlez,
-- @Izlez (quantities in and out) and @Vr_Vlez, @Vr_Izlez (their values at each item's purchase
-- price, Stavr.NabCena, with the item's tax when @SoDDV is 'D') of article @Sifra_Art's items in
-- unit @Sifra_OE (or those of the unit group @KoiOE; all when both are null) dated up to @Datum_Dok_Do
-- (from @Datum_Dok_Od when given), of client @Sifra_Kup and object @Sifra_Obj when given; 0 when
-- there are none, without transfers (documents of Sifra_Za 3) when @SoPrenosnici is 'N' ("Neprik
-- pren"). The card sends the day before its from-date as @Datum_Dok_Do.
-- @Datum_Nal_Od/@Datum_Nal_Do (journal dates) pick nothing: the items (Stavr) here carry no journal.
SELECT COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS Vlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic END), 0) AS Izlez,
       COALESCE(ROUND(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * s.NabCena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END END), 4), 0) AS Vr_Vlez,
       COALESCE(ROUND(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic * s.NabCena * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(s.POsn, 0) / 100.0 ELSE 1 END END), 4), 0) AS Vr_Izlez
FROM Stavr s LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Dok_Od))
  AND (@Datum_Dok_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Dok_Do))
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup)
  AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND (IFNULL(@SoPrenosnici, 'D') <> 'N' OR IFNULL(d.Sifra_Za, '') <> '3');
