-- Stand-in for SQL Server: procedure sp_filt_asort @Sifra_Oe, [@Sifra_Oe2], @Sifra_Nar, @Sifra_Kup,
-- @KojaCena, [@Sifra_GrNar] and the article filter's fields, each sent only when filled (UnvNarLogist.
-- AsortOdFilt; a-nar_pat with Konfig nar_po_asort_spec D, "po asortiman" (F11), MaskNarStavki.
-- PopolniOdFiltArt): the active articles (KatArt) of the assortment @Sifra_Asort, area @Sifra_Oblast,
-- sub-area @Sifra_PodOblast, group @Sifra_Gr, subgroup @Sifra_Podg (Asortiman > Oblast > PodOblast >
-- Grupi > Podgrupi), codes @Sifra_Art_Od..@Sifra_Art_Do, supplier @Kto, brand @Sifra_Brand (Sifra_drg)
-- and its collective brand @Sifra_Zbiren (DrgPodel.Sifra_drg1), @Lokacija, @Sifra_LayoutUnit, marks
-- @Drugo1..@Drugo7 and the comma list @ListaSifArt, each row as sp_daj_zal_rez gives it: price
-- (@KojaCena '1' MalCena, else DogCena), cost, Zaliha the stock in units @Sifra_Oe/@Sifra_Oe2 and
-- Rezerv what their open orders of the order group (with none, all) hold, by article code. @Sifra_Kup does not narrow it.
SELECT k.Sifra_Art AS sifra_art, k.ImeArt AS imeart, k.EdMera AS edmera, COALESCE(k.Nom, '') AS nom,
       COALESCE(k.alt_sifra, '') AS alt_sifra, COALESCE(t.ProcOsn, 0) AS posn, k.Sifra_Tar AS ptar,
       COALESCE(CASE WHEN @KojaCena = '1' THEN k.MalCena ELSE k.DogCena END, 0) AS ProdCena,
       COALESCE(k.Nabavna, 0) AS CenaSoa,
       (SELECT COALESCE(SUM(CASE WHEN tn.VlIzl = 'I' THEN 1 WHEN tn.VlIzl = 'V' THEN -1 ELSE 0 END * (s.Kolic - COALESCE(s.Realiz_Kolic, 0))), 0)
          FROM Naracki n JOIN StaNaracki s ON s.NarID = n.NarID JOIN TipNarac tn ON tn.Sifra_Nar = n.Sifra_nar
         WHERE s.Sifra_Art = k.Sifra_Art
           AND (COALESCE(@Sifra_GrNar, (SELECT Sifra_GrNar FROM TipNarac WHERE Sifra_Nar = CAST(@Sifra_Nar AS INTEGER))) IS NULL
                OR CAST(tn.Sifra_GrNar AS INTEGER) = CAST(COALESCE(@Sifra_GrNar, (SELECT Sifra_GrNar FROM TipNarac WHERE Sifra_Nar = CAST(@Sifra_Nar AS INTEGER))) AS INTEGER))
           AND CAST(n.Sifra_oe AS INTEGER) IN (CAST(@Sifra_Oe AS INTEGER), CAST(@Sifra_Oe2 AS INTEGER))
           AND COALESCE(n.Realiziran, 'N') <> 'D' AND COALESCE(s.Realiziran, 'N') <> 'D') AS Rezerv,
       (SELECT COALESCE(SUM(CASE WHEN r.VlIzl = 'V' THEN r.Kolic ELSE -r.Kolic END), 0) FROM Stavr r
         WHERE r.Sifra_Art = k.Sifra_Art AND r.Sifra_OE IN (CAST(@Sifra_Oe AS INTEGER), CAST(@Sifra_Oe2 AS INTEGER))) AS Zaliha
FROM KatArt k LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
     LEFT JOIN Podgrupi pg ON pg.Sifra_Podg = k.sifra_podg LEFT JOIN Grupi g ON g.Sifra_Gr = pg.Sifra_Gr
     LEFT JOIN PodOblast po ON po.Sifra_PodOblast = g.Sifra_PodOblast LEFT JOIN Oblast o ON o.Sifra_Oblast = po.Sifra_Oblast
     LEFT JOIN DrgPodel d ON d.Sifra_Drg = k.sifra_drg
WHERE COALESCE(k.Aktiven, 'D') <> 'N'
  AND (@Sifra_Asort IS NULL OR o.Sifra_Asort = CAST(@Sifra_Asort AS INTEGER))
  AND (@Sifra_Oblast IS NULL OR po.Sifra_Oblast = CAST(@Sifra_Oblast AS INTEGER))
  AND (@Sifra_PodOblast IS NULL OR g.Sifra_PodOblast = @Sifra_PodOblast)
  AND (@Sifra_Gr IS NULL OR pg.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Podg IS NULL OR k.sifra_podg = @Sifra_Podg)
  AND (@Sifra_Art_Od IS NULL OR k.Sifra_Art >= @Sifra_Art_Od)
  AND (@Sifra_Art_Do IS NULL OR k.Sifra_Art <= @Sifra_Art_Do)
  AND (@Kto IS NULL OR k.kto = @Kto)
  AND (@Sifra_Brand IS NULL OR k.sifra_drg = CAST(@Sifra_Brand AS INTEGER))
  AND (@Sifra_Zbiren IS NULL OR d.Sifra_drg1 = @Sifra_Zbiren)
  AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
  AND (@Sifra_LayoutUnit IS NULL OR k.Sifra_LayOutUnit = @Sifra_LayoutUnit)
  AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2)
  AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3) AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4)
  AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR k.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR k.Drugo7 = @Drugo7)
  AND (@ListaSifArt IS NULL OR instr(',' || replace(@ListaSifArt, ' ', '') || ',', ',' || k.Sifra_Art || ',') > 0)
ORDER BY k.Sifra_Art;
