-- Stand-in for SQL Server: procedure sp_Odjava_View (IzvMater.Odjava.vb Odjava; a-odjava with Konfig
-- BrzaOdjava D, the quick sign-off; its grid and report are the turnover's, sp_stavr_prom_art_n):
-- per article the stock in unit @Sifra_OE (or the unit group @KoiOE) on @Datum_Dok_Od (the items,
-- Stavr, up to that day; none before when null), what came in and went out after it up to today, the
-- stock today, and their values at the unit's current price (its price change saved last, RazlCeni, else KatArt.Cena, with the tariff's tax when
-- @SoDDV is 'D'). Articles as sp_Odjava: range, group, subgroup, location, brand, division,
-- @Drugo1..7, active flag, supplier @Sifra_Kup (the catalog's, KatArt.kto, when @DobavOd is 'K', else
-- the items' client); without @SiteArt 'D' only articles with items; @KoiArt keeps by the stock on the
-- day: R not zero, P positive, N negative, E zero.
SELECT Sifra_Art, ImeArt, EdMera, PocSost, Vlez, Izlez, PocSost + Vlez - Izlez AS KrajSost,
       ROUND(Vlez * Cena, 2) AS Vr_Vlez, ROUND(Izlez * Cena, 2) AS Vr_Izlez, ROUND((PocSost + Vlez - Izlez) * Cena, 2) AS KrajVr
FROM (
  SELECT a.Sifra_Art, a.ImeArt AS ImeArt, a.EdMera AS EdMera,
         IFNULL(z.PocSost, 0) AS PocSost, IFNULL(z.Vlez, 0) AS Vlez, IFNULL(z.Izlez, 0) AS Izlez,
         COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena, 0) * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END AS Cena,
         z.Sifra_Art IS NOT NULL AS ImaStavki
  FROM KatArt a
  LEFT JOIN (SELECT s.Sifra_Art,
                    SUM(CASE WHEN @Datum_Dok_Od IS NOT NULL AND date(s.Datum_Dok) <= date(@Datum_Dok_Od) THEN CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END ELSE 0 END) AS PocSost,
                    SUM(CASE WHEN (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) > date(@Datum_Dok_Od)) AND date(s.Datum_Dok) <= date('now') AND s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez,
                    SUM(CASE WHEN (@Datum_Dok_Od IS NULL OR date(s.Datum_Dok) > date(@Datum_Dok_Od)) AND date(s.Datum_Dok) <= date('now') AND s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez
             FROM Stavr s
             WHERE (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR s.Sifra_OE IN (SELECT Sifra_OE FROM SGrOrg WHERE Sif_GrOrg = @KoiOE))
               AND (@Sifra_Kup IS NULL OR IFNULL(@DobavOd, 'K') = 'K' OR s.Sifra_Kup = @Sifra_Kup)
             GROUP BY s.Sifra_Art) z ON z.Sifra_Art = a.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
  WHERE (@Sifra_Art_Od IS NULL OR a.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR a.Sifra_Art <= @Sifra_Art_Do)
    AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
    AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div) AND (@Aktiven IS NULL OR IFNULL(a.Aktiven, 'D') = @Aktiven)
    AND (@Sifra_Kup IS NULL OR IFNULL(@DobavOd, 'K') <> 'K' OR a.kto = @Sifra_Kup)
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
    AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
    AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
) x
WHERE (@SiteArt = 'D' OR ImaStavki)
  AND (@KoiArt IS NULL OR @KoiArt = 'S' OR (@KoiArt = 'R' AND PocSost <> 0) OR (@KoiArt = 'P' AND PocSost > 0)
       OR (@KoiArt = 'N' AND PocSost < 0) OR (@KoiArt = 'E' AND PocSost = 0))
ORDER BY Sifra_Art;
