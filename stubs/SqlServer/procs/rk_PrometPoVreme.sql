-- Stand-in for SQL Server: procedure rk_PrometPoVreme (a-prod_povreme, PodgPromPoSmetki ->
-- IzvKomerc.PreglPrometPoVreme): the register's turnover by time of day: the receipts (KPromet, by the
-- time DatumVreme they were made) of unit @Sifra_Oe between @Datum_Od and @Datum_Do (all days without
-- them), of register @BrKasa and receipt kind @TipSmetka (the document type Grp_Kasa), paid by client
-- @Sifra_Klient (KPlkProm), per hour (@NaPolaSat 'D': per half hour), day by day (@PoDenovi 'D') or for
-- the whole period: how many receipts, the quantity and the value of their items (the document saved
-- with the receipt: Dokr by Grp_Kasa and Departm, its Stavr lines), of the articles @Sifra_ArtOd..Do
-- whose name holds @ImeArtDel, of group, subgroup, brand (@Sifra_Drg), collective brand (@Sifra_Drg1),
-- supplier (@Kto, KatArt.Kto) and the article divisions @ADrugo1..7.
WITH S AS (
    SELECT r.Sifra_oe, r.Grp_Kasa, r.BrKasa, r.Broj_Ska, r.DatumVreme,
           CASE WHEN IFNULL(@PoDenovi, 'D') = 'D' THEN date(r.DatumVreme) END AS Datum,
           strftime('%H', r.DatumVreme) || CASE WHEN IFNULL(@NaPolaSat, 'N') = 'D' AND CAST(strftime('%M', r.DatumVreme) AS INTEGER) >= 30
                                               THEN ':30' ELSE ':00' END AS Vreme,
           s.Kolic, s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0) AS Vred
    FROM KPromet r
    JOIN Dokr d ON d.Sifra_oe = r.Sifra_oe AND d.Sifra_dok = r.Grp_Kasa AND CAST(d.Broj_dok AS TEXT) = r.Departm
    JOIN Stavr s ON s.DokrID = d.DokrID
    JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
    LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
    LEFT JOIN DrgPodel b ON b.Sifra_Drg = k.Sifra_drg
    WHERE (@Sifra_Oe IS NULL OR r.Sifra_oe = @Sifra_Oe)
      AND (@Datum_Od IS NULL OR date(r.DatumVreme) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(r.DatumVreme) <= date(@Datum_Do))
      AND (@BrKasa IS NULL OR r.BrKasa = @BrKasa) AND (@TipSmetka IS NULL OR r.Grp_Kasa = @TipSmetka)
      AND (@Sifra_Klient IS NULL OR EXISTS (SELECT 1 FROM KPlkProm pl WHERE pl.Sifra_oe = r.Sifra_oe AND pl.Grp_Kasa = r.Grp_Kasa
                                            AND pl.BrKasa = r.BrKasa AND pl.Broj_Ska = r.Broj_Ska AND pl.Sifra_Kup = @Sifra_Klient))
      AND (@Sifra_ArtOd IS NULL OR s.Sifra_Art >= @Sifra_ArtOd) AND (@Sifra_ArtDo IS NULL OR s.Sifra_Art <= @Sifra_ArtDo)
      AND (@ImeArtDel IS NULL OR upper(k.ImeArt) LIKE '%' || upper(@ImeArtDel) || '%')
      AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
      AND (@Sifra_Drg IS NULL OR k.Sifra_drg = @Sifra_Drg) AND (@Sifra_Drg1 IS NULL OR b.Sifra_drg1 = @Sifra_Drg1)
      AND (@Kto IS NULL OR k.Kto = @Kto)
      AND (@ADrugo1 IS NULL OR k.Drugo1 = @ADrugo1) AND (@ADrugo2 IS NULL OR k.Drugo2 = @ADrugo2)
      AND (@ADrugo3 IS NULL OR k.Drugo3 = @ADrugo3) AND (@ADrugo4 IS NULL OR k.Drugo4 = @ADrugo4)
      AND (@ADrugo5 IS NULL OR k.Drugo5 = @ADrugo5) AND (@ADrugo6 IS NULL OR k.Drugo6 = @ADrugo6)
      AND (@ADrugo7 IS NULL OR k.Drugo7 = @ADrugo7))
SELECT S.Datum, S.Vreme, COUNT(DISTINCT S.Sifra_oe || '/' || S.Grp_Kasa || '/' || S.BrKasa || '/' || S.Broj_Ska) AS BrSmetki,
       SUM(S.Kolic) AS Kolic, ROUND(SUM(S.Vred), 2) AS Iznos,
       ROUND(SUM(S.Vred) / COUNT(DISTINCT S.Sifra_oe || '/' || S.Grp_Kasa || '/' || S.BrKasa || '/' || S.Broj_Ska), 2) AS ProsSmetka
FROM S
GROUP BY S.Datum, S.Vreme
ORDER BY S.Datum, S.Vreme;
