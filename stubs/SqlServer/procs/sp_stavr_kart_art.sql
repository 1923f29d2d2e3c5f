-- Stand-in for SQL Server: procedure sp_stavr_kart_art, the item card (IzvMater.KarticaArtikal):
-- the article's document items in @Sifra_OE (all units when null) or the units of the unit group
-- @KoiOE, between the optional document dates and the dates of the journal (Nalozi) the document
-- (Dokr) was booked in (@Datum_Nal_Od/Do), for one partner when @Sifra_Kup is given and its object
-- @Sifra_Obj (the document's); inputs (V) and outputs (I) with their value. @KontrSer keeps the
-- items of that control series (the screen sends it with @PrikKontrSer 'D', "So kontrser"; each row
-- carries its KontrSer); @SoPrenosnici 'N' ("Neprik pren") leaves out transfers (documents of
-- Sifra_Za 3); @CenaPl_POsnOdArt_BezDDV 'D' ("Planski ceni") values each item at its unit's planned
-- price of its date (CeniPlanski, as SP_DajPlanCenaZaArt), without the article's tax when that price
-- has it, where there is one. @PrikZbFakt 'D' ("Zb fakt") only asks the report to show the summary
-- invoice a document went into: it picks, orders and computes nothing. @Vlez, @Izlez, @Vr_Vlez and
-- @Vr_Izlez are sp_stavr_prom_art's outputs on the caller's reused command, not sent here.
-- The card is not told "Prod cena" or "so DDV" (its report picks by its ProdCena and VI
-- parameters), so each item also comes at the sales price (ProdCena: a receipt at the article's
-- price, KatArt.Cena, an output at its own) with its value without and with the tariff's tax.
SELECT s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_OE, s.VlIzl, s.KontrSer,
       CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END AS Vlez,
       CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END AS Izlez,
       s.Cena, s.Kolic * s.Cena AS Iznos, a.ImeArt, a.EdMera,
       CASE WHEN s.VlIzl = 'V' THEN a.Cena ELSE s.Cena END AS ProdCena,
       s.Kolic * CASE WHEN s.VlIzl = 'V' THEN a.Cena ELSE s.Cena END AS ProdIznos,
       s.Kolic * CASE WHEN s.VlIzl = 'V' THEN a.Cena ELSE s.Cena END * (1 + COALESCE(t.ProcOsn, 0) / 100.0) AS ProdIznosDDV
FROM (SELECT s.DokID, s.DokrID, s.Datum_Dok, s.Sifra_Dok, s.Broj_Dok, s.Sifra_OE, s.VlIzl, s.KontrSer, s.Kolic, s.Sifra_Art, s.Sifra_Kup,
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
  AND (IFNULL(@SoPrenosnici, 'D') <> 'N' OR IFNULL(d.Sifra_Za, '') <> '3')
ORDER BY s.Datum_Dok, s.DokID;
