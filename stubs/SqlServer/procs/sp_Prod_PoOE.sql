-- Stand-in for SQL Server: procedure sp_Prod_PoOE (IzvKomerc.TopOrgEd, a-toplistaorg): the sales of
-- each unit: what went out of it (document items VlIzl I, of document type @TipDokProd if given)
-- from @Datum_Od to @Datum_Do: documents, quantity, purchase and sales value and the difference,
-- filtered by unit, articles, buyers, group, subgroup, supplier (@Kto) and brand; in the order
-- @Podred (S code, A name, 1 documents, 2 quantity, otherwise value). With @SoFinSaldo 'D'
-- (IzvKomerc.MesizvNes, a-mes_izv_nes) also the value with tax, kg, invoices, buyer-days,
-- buyers, their sale points, days of sale, and the buyers' balance of the unit's documents
-- (KomintDok; by buyer K, by the documents' salesman P) up to @Datum_Do and of those already due.
-- @PoOEPat groups by unit (O or none), salesman P (the document's, or with @KomercKako 'T' the
-- buyer's), group of salesmen G (SGrPat), buyer K, carrier D, point of sale M (buyer/object) or the
-- article's location L; Sifra_OE and ImeOrg then hold that code and name. Also filtered by the units
-- @KoiOE, the salesmen @KoiPat, the buyers' divisions @Pod1..7, type @Sifra_Tip, type letters @Tipkup,
-- cities and regions, groups @GrKup (by buyer, or with @Komint_KObj 'O' by object), the articles'
-- marks @Drugo1..7, location, groups @GrArt, the division @Sifra_Div, the types of @TipDokProd (a
-- list; the screen adds @TipDokKalo's to it) and with @PocnuvaSo 'D' the article codes beginning
-- with @Sifra_Art_Od. Change nothing here: @RazbijSostav (no composite articles' parts in Stavr),
-- @PoKojDatum (items hold one date), @PatnikPoLokOdArt (no salesman per location), @VratiSto (the
-- caller's shape, given by @SoFinSaldo).
DROP TABLE IF EXISTS temp.ProdPoOEOsn;
CREATE TEMP TABLE ProdPoOEOsn AS
SELECT s.Kluc AS Sifra_OE, COALESCE(MAX(s.ImeKluc), '') AS ImeOrg, COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrDok,
       SUM(s.Kolic) AS Kolic,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS VrNabavna,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END), 2) AS Vrednost,
       ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 / CASE WHEN s.DanDokCena = 'D' THEN 1 + COALESCE(s.POsn, 0) / 100.0 ELSE 1 END
                 - s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.MagCena, 0), k.Nabavna)), 2) AS Razlika
       , ROUND(SUM(s.Kolic * COALESCE(NULLIF(s.DokCena, 0), s.Cena) * (1 - COALESCE(s.Uces, 0) / 100.0)
                 * CASE WHEN s.DanDokCena = 'D' THEN 1 ELSE 1 + COALESCE(s.POsn, 0) / 100.0 END), 2) AS Vr_Krajna,
       SUM(s.Kolic * k.tezina) AS KolicVoKg, COUNT(DISTINCT COALESCE(s.Sifra_Kup, d.Sifra_Kup) || date(s.Datum_Dok)) AS UspesniPoseti,
       COUNT(DISTINCT COALESCE(s.Sifra_Kup, d.Sifra_Kup)) AS Br_Komint,
       COUNT(DISTINCT COALESCE(s.Sifra_Kup, d.Sifra_Kup) || '/' || COALESCE(d.Sifra_Obj, '')) AS ProdMesta,
       COUNT(DISTINCT date(s.Datum_Dok)) AS Prodazba,
       (SELECT COALESCE(SUM(f.Dolzi - f.Pobaruva), 0) FROM KomintDok f WHERE (CASE @PoOEPat WHEN 'K' THEN f.Sifra_Kup WHEN 'P' THEN CAST(f.Sifra_Pat AS INT) ELSE f.Sifra_OE END) = s.Kluc
           AND f.Sifra_Za = '1' AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE)
           AND (@Datum_Do IS NULL OR date(f.Datum_Dok) <= date(@Datum_Do))) AS Saldo,
       (SELECT COALESCE(SUM(f.Dolzi - f.Pobaruva), 0) FROM KomintDok f WHERE (CASE @PoOEPat WHEN 'K' THEN f.Sifra_Kup WHEN 'P' THEN CAST(f.Sifra_Pat AS INT) ELSE f.Sifra_OE END) = s.Kluc
           AND f.Sifra_Za = '1' AND (@Sifra_OE IS NULL OR f.Sifra_OE = @Sifra_OE)
           AND date(f.Datum_Dosp) < date(COALESCE(@Datum_Do, 'now'))) AS Dosp_Saldo
FROM (SELECT s.*, CASE @PoOEPat WHEN 'P' THEN CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) WHEN 'G' THEN (SELECT MIN(g.Sif_GrPat) FROM SGrPat g WHERE g.Sifra_Pat = CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT))
                  WHEN 'K' THEN COALESCE(s.Sifra_Kup, d.Sifra_Kup) WHEN 'D' THEN d.Sifra_Prev
                  WHEN 'M' THEN COALESCE(s.Sifra_Kup, d.Sifra_Kup) || '/' || COALESCE(d.Sifra_Obj, '') WHEN 'L' THEN k.lokacija
                  ELSE s.Sifra_OE END AS Kluc,
             CASE @PoOEPat WHEN 'P' THEN (SELECT ImePat FROM Patnici WHERE Sifra_Pat = CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT))
                  WHEN 'G' THEN (SELECT r.Ime_GrPat FROM SGrPat g JOIN GrPat r ON r.Sif_GrPat = g.Sif_GrPat WHERE g.Sifra_Pat = CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) ORDER BY g.Sif_GrPat)
                  WHEN 'K' THEN m.ImeKup WHEN 'D' THEN (SELECT ImePrev FROM Prevoznik WHERE Sifra_Prev = d.Sifra_Prev)
                  WHEN 'M' THEN COALESCE((SELECT ImeObj FROM KObj WHERE Sifra_Kup = m.Sifra_Kup AND Sifra_Obj = d.Sifra_Obj), m.ImeKup)
                  WHEN 'L' THEN k.lokacija ELSE (SELECT ImeOrg FROM OrgEd WHERE Sifra_OE = s.Sifra_OE) END AS ImeKluc
      FROM Stavr s LEFT JOIN Dokr d ON d.DokrID = s.DokrID
      LEFT JOIN Komint m ON m.Sifra_Kup = COALESCE(s.Sifra_Kup, d.Sifra_Kup)
      LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
      WHERE (@KoiPat IS NULL OR instr(',' || replace(replace(@KoiPat, '''', ''), ' ', '') || ',', ',' || CAST(CASE WHEN @KomercKako = 'T' THEN m.Sifra_Pat ELSE d.Sifra_Pat END AS INT) || ',') > 0)
        AND (@Sifra_Tip IS NULL OR m.Sifra_Tip = @Sifra_Tip) AND (@Tipkup IS NULL OR instr(@Tipkup, m.TipKup) > 0)
        AND (@Pod1 IS NULL OR m.Kdrugo1 = @Pod1) AND (@Pod2 IS NULL OR m.Kdrugo2 = @Pod2) AND (@Pod3 IS NULL OR m.Kdrugo3 = @Pod3)
        AND (@Pod4 IS NULL OR m.Kdrugo4 = @Pod4) AND (@Pod5 IS NULL OR m.Kdrugo5 = @Pod5) AND (@Pod6 IS NULL OR m.Kdrugo6 = @Pod6)
        AND (@Pod7 IS NULL OR m.Kdrugo7 = @Pod7)
        AND (@Koi_Gradovi IS NULL OR instr(',' || replace(replace(@Koi_Gradovi, '''', ''), ' ', '') || ',', ',' || m.Sifra_Grad || ',') > 0)
        AND (@Koi_Regioni IS NULL OR instr(',' || replace(replace(@Koi_Regioni, '''', ''), ' ', '') || ',', ',' || m.Sifra_reg || ',') > 0)
        AND (@GrKup IS NULL OR EXISTS (SELECT 1 FROM SGrKupObj g WHERE instr(@GrKup, g.Sif_GrKup) > 0 AND g.Sifra_Kup = m.Sifra_Kup
                                       AND (COALESCE(@Komint_KObj, 'K') <> 'O' OR g.Sifra_Obj = d.Sifra_Obj)))
        AND (@GrArt IS NULL OR EXISTS (SELECT 1 FROM SGrArt g WHERE instr(@GrArt, g.Sif_GrArt) > 0 AND g.Sifra_Art = s.Sifra_Art))
        AND (@Drugo1 IS NULL OR k.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR k.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR k.Drugo3 = @Drugo3)
        AND (@Drugo4 IS NULL OR k.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR k.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR k.Drugo6 = @Drugo6)
        AND (@Drugo7 IS NULL OR k.Drugo7 = @Drugo7) AND (@Lokacija IS NULL OR k.lokacija = @Lokacija)
        AND (@Sifra_Div IS NULL OR d.Sifra_Div = @Sifra_Div)) s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@TipDokProd IS NULL OR instr(',' || replace(@TipDokProd, ' ', '') || ',', ',' || s.Sifra_Dok || ',') > 0)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE) AND (@KoiOE IS NULL OR ',' || @KoiOE || ',' LIKE '%,' || s.Sifra_OE || ',%')
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od OR (@PocnuvaSo = 'D' AND s.Sifra_Art LIKE @Sifra_Art_Od || '%')) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
GROUP BY s.Kluc
ORDER BY CASE @Podred WHEN 'S' THEN s.Kluc WHEN 'A' THEN ImeOrg END,
         CASE @Podred WHEN '1' THEN -BrDok WHEN '2' THEN -Kolic ELSE -Vrednost END;
DROP VIEW IF EXISTS temp.ProdPoOE;
CREATE TEMP VIEW ProdPoOE AS SELECT Sifra_OE, ImeOrg, BrDok, Kolic, VrNabavna, Vrednost, Razlika FROM ProdPoOEOsn;
DROP VIEW IF EXISTS temp.ProdPoOED;
CREATE TEMP VIEW ProdPoOED AS SELECT o.*, Vrednost AS Vr_SoRabat, BrDok AS Br_Fri FROM ProdPoOEOsn o;
SELECT * FROM [ProdPoOE{@SoFinSaldo}];
