-- Stand-in for SQL Server: procedure sp_ZalihaNaKarticki (IzvMater.ArtSoSerBr.vb ZalArtSoSerBr; a-tekzal with
-- Konfig SerBrDali D and "So ser br" ticked): the stock on @Datum by article and serial number: the
-- stored document items (Stavr) carrying a serial number (KontrSer) up to that day in unit @Sifra_OE
-- (or the units of the list @Koi_OE), in less out, with the unit's current price (its price change saved last, RazlCeni, else KatArt.Cena) and value.
-- Articles: range @Sifra_Od..@Sifra_Do, group, subgroup, location, brand (sifra_drg), division,
-- supplier @Kto (KatArt.kto), @Drugo1..5; serial numbers @SeriskiBrOd..@SeriskiBrDo; @Koi_Artikli
-- keeps by the stock: S not zero, P positive, N negative, 0 zero.
SELECT * FROM (
  SELECT s.Sifra_Art, a.ImeArt, a.EdMera, s.KontrSer AS SeriskiBr,
         SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE 0 END) AS Vlez, SUM(CASE WHEN s.VlIzl = 'I' THEN s.Kolic ELSE 0 END) AS Izlez,
         SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) AS Zaliha, COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena, 0) AS Cena,
         ROUND(SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic ELSE -s.Kolic END) * COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena, 0), 2) AS Vrednost
  FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
  LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
  WHERE IFNULL(s.KontrSer, '') <> '' AND date(s.Datum_Dok) <= date(@Datum)
    AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@Koi_OE IS NULL OR ',' || REPLACE(@Koi_OE, ' ', '') || ',' LIKE '%,' || s.Sifra_OE || ',%')
    AND (@Sifra_Od IS NULL OR s.Sifra_Art >= @Sifra_Od) AND (@Sifra_Do IS NULL OR s.Sifra_Art <= @Sifra_Do)
    AND (@SeriskiBrOd IS NULL OR s.KontrSer >= @SeriskiBrOd) AND (@SeriskiBrDo IS NULL OR s.KontrSer <= @SeriskiBrDo)
    AND (@Sifra_Gr IS NULL OR p.Sifra_gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
    AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija) AND (@Sifra_Brand IS NULL OR a.sifra_drg = @Sifra_Brand)
    AND (@Sifra_Div IS NULL OR a.sifra_div = @Sifra_Div) AND (@Kto IS NULL OR a.kto = @Kto)
    AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
    AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5)
  GROUP BY s.Sifra_Art, s.KontrSer
) x
WHERE @Koi_Artikli IS NULL OR (@Koi_Artikli = 'S' AND Zaliha <> 0) OR (@Koi_Artikli = 'P' AND Zaliha > 0)
   OR (@Koi_Artikli = 'N' AND Zaliha < 0) OR (@Koi_Artikli = '0' AND Zaliha = 0)
ORDER BY Sifra_Art, SeriskiBr;
