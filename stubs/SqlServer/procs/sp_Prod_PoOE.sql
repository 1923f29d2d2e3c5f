-- Stand-in for SQL Server: procedure sp_Prod_PoOE (IzvKomerc.TopOrgEd, a-toplistaorg): the sales of
-- each unit: what went out of it (document items VlIzl I, of document type @TipDokProd if given)
-- from @Datum_Od to @Datum_Do: documents, quantity, purchase and sales value and the difference,
-- filtered by unit, articles, buyers, group, subgroup, supplier (@Kto) and brand; in the order
-- @Podred (S code, A name, 1 documents, 2 quantity, otherwise value). With @SoFinSaldo 'D'
-- (IzvKomerc.MesizvNes, a-mes_izv_nes) also the value with tax, kg, invoices, buyer-days,
-- buyers, their sale points, days of sale, and the buyers' balance of the unit's documents
-- (KomintDok) up to @Datum_Do and of those already due.
DROP TABLE IF EXISTS temp.ProdPoOEOsn;
CREATE TEMP TABLE ProdPoOEOsn AS
SELECT s.Sifra_OE AS Sifra_OE, COALESCE(o.ImeOrg, '') AS ImeOrg, COUNT(DISTINCT COALESCE(s.DokrID, s.DokID)) AS BrDok,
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
       (SELECT COALESCE(SUM(f.Dolzi - f.Pobaruva), 0) FROM KomintDok f WHERE f.Sifra_OE = s.Sifra_OE AND f.Sifra_Za = '1'
           AND (@Datum_Do IS NULL OR date(f.Datum_Dok) <= date(@Datum_Do))) AS Saldo,
       (SELECT COALESCE(SUM(f.Dolzi - f.Pobaruva), 0) FROM KomintDok f WHERE f.Sifra_OE = s.Sifra_OE AND f.Sifra_Za = '1'
           AND date(f.Datum_Dosp) < date(COALESCE(@Datum_Do, 'now'))) AS Dosp_Saldo
FROM Stavr s
JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = k.Sifra_Podg
LEFT JOIN OrgEd o ON o.Sifra_OE = s.Sifra_OE
LEFT JOIN Dokr d ON d.DokrID = s.DokrID
WHERE s.VlIzl = 'I'
  AND (@TipDokProd IS NULL OR s.Sifra_Dok = @TipDokProd)
  AND (@Sifra_OE IS NULL OR s.Sifra_OE = @Sifra_OE)
  AND (@Datum_Od IS NULL OR date(s.Datum_Dok) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(s.Datum_Dok) <= date(@Datum_Do))
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Kup_Od IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR COALESCE(s.Sifra_Kup, d.Sifra_Kup) <= @Sifra_Kup_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR k.Sifra_Podg = @Sifra_Podg)
  AND (@Kto IS NULL OR k.Kto = @Kto) AND (@Sifra_Brand IS NULL OR k.Sifra_drg = @Sifra_Brand)
GROUP BY s.Sifra_OE
ORDER BY CASE @Podred WHEN 'S' THEN s.Sifra_OE WHEN 'A' THEN o.ImeOrg END,
         CASE @Podred WHEN '1' THEN -BrDok WHEN '2' THEN -Kolic ELSE -Vrednost END;
DROP VIEW IF EXISTS temp.ProdPoOE;
CREATE TEMP VIEW ProdPoOE AS SELECT Sifra_OE, ImeOrg, BrDok, Kolic, VrNabavna, Vrednost, Razlika FROM ProdPoOEOsn;
DROP VIEW IF EXISTS temp.ProdPoOED;
CREATE TEMP VIEW ProdPoOED AS SELECT o.*, Vrednost AS Vr_SoRabat, BrDok AS Br_Fri FROM ProdPoOEOsn o;
SELECT * FROM [ProdPoOE{@SoFinSaldo}];
