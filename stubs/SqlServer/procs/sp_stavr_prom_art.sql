-- Stand-in for SQL Server: procedure sp_stavr_prom_art, the item card's opening balance
-- (IzvMater.KarticaArtikal): outputs @Vlez, @Izlez (quantities in and out) and @Vr_Vlez,
-- @Vr_Izlez (their values) of the article's items in @Sifra_OE (all units when null) or the units
-- of the unit group @KoiOE up to the optional document dates and the dates of the journal (Nalozi)
-- the document (Dokr) was booked in (@Datum_Nal_Od/Do), of partner @Sifra_Kup and its object
-- @Sifra_Obj when given, of control series @KontrSer when given; 0 when there are none. Each item at
-- its price; with @PoProdaznaC 'D' ("Prod cena") a receipt at the article's sales price
-- (KatArt.Cena); with @CenaPl_POsnOdArt_BezDDV 'D' ("Planski ceni") at its unit's planned price of
-- its date without tax, as sp_stavr_kart_art; with @SoDDV 'D' the tax of the article's tariff added.
-- @SoPrenosnici 'N' ("Neprik pren") leaves out transfers (documents of Sifra_Za 3). @DajTekSost is
-- sent to the packaging card's listing procedure (IzvMater.KarticaArtSostAmb), not here.
SELECT COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic END), 0) AS Vlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic END), 0) AS Izlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic * CASE WHEN @PoProdaznaC = 'D' THEN a.Cena ELSE s.Cena END
                         * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END END), 0) AS Vr_Vlez,
       COALESCE(SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic * s.Cena
                         * CASE WHEN @SoDDV = 'D' THEN 1 + COALESCE(t.ProcOsn, 0) / 100.0 ELSE 1 END END), 0) AS Vr_Izlez
FROM (SELECT s.DokrID, s.Sifra_OE, s.Datum_Dok, s.VlIzl, s.KontrSer, s.Kolic, s.Sifra_Art, s.Sifra_Kup,
             COALESCE(CASE WHEN @CenaPl_POsnOdArt_BezDDV = 'D' THEN
                 (SELECT p.Cena / CASE WHEN p.DanCena = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END
                  FROM CeniPlanski p JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
                  WHERE p.Sifra_Art = s.Sifra_Art AND date(p.Vazi_Od) <= date(s.Datum_Dok)
                    AND p.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = s.Sifra_OE)
                  ORDER BY p.Vazi_Od DESC LIMIT 1) END, s.Cena) AS Cena
      FROM Stavr s) s
JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
LEFT JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN Nalozi n ON n.Sifra_Nal = d.Sifra_nal AND n.Broj_Nal = d.Broj_nal
WHERE s.Sifra_Art = @Sifra_Art
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
  AND (@Datum_Dok_Od IS NULL OR s.Datum_Dok >= @Datum_Dok_Od)
  AND (@Datum_Dok_Do IS NULL OR s.Datum_Dok <= @Datum_Dok_Do)
  AND (@Datum_Nal_Od IS NULL OR date(n.Datum_Nal) >= date(@Datum_Nal_Od)) AND (@Datum_Nal_Do IS NULL OR date(n.Datum_Nal) <= date(@Datum_Nal_Do))
  AND (@Sifra_Kup IS NULL OR s.Sifra_Kup = @Sifra_Kup) AND (@Sifra_Obj IS NULL OR d.Sifra_Obj = @Sifra_Obj)
  AND (@KontrSer IS NULL OR s.KontrSer = @KontrSer)
  AND (IFNULL(@SoPrenosnici, 'D') <> 'N' OR IFNULL(d.Sifra_Za, '') <> '3');
