-- Stand-in for SQL Server: procedure sp_PreglSostavGR (a-preg_sost_GR): the recipes (SostavKontr)
-- of article @Sifra_Art and recipe code @KontrSer dated in the period (NULL: any), each material
-- with its quantity for the batch Za_Kolku, valued at the price @KojaCena names (PodgSostavGR):
-- 'N' the last purchase price (the catalogue's Nabavna), 'P' the planned price (CeniPlanski, as
-- SP_DajPlanCenaZaArt: the latest from on or before @DatumCena for a group of units unit
-- @Sifra_OeCena belongs to), 'S' the average purchase price of what came into unit @Sifra_OeCena
-- up to @DatumCena (document items VlIzl V); 0 where there is none; NULL: no value. With @SoDDV 'D'
-- the price holds the material's tax, else not: a planned price stored with tax (its DanCena 'D')
-- loses it without, as UnvMater.NajdiPlanskaCena's callers do. The price is rounded to 4 decimals,
-- as the program keeps prices, the value to 2.
WITH c AS (
  SELECT k.Sifra_Art, CASE @KojaCena WHEN 'N' THEN k.Nabavna
    WHEN 'P' THEN COALESCE(pl.Cena, 0)
    WHEN 'S' THEN COALESCE((SELECT SUM(s.Kolic * COALESCE(NULLIF(s.NabCena, 0), NULLIF(s.DokCena, 0), s.Cena)) / NULLIF(SUM(s.Kolic), 0)
        FROM Stavr s WHERE s.Sifra_Art = k.Sifra_Art AND s.VlIzl = 'V' AND s.Sifra_OE = CAST(@Sifra_OeCena AS INTEGER)
          AND date(s.Datum_Dok) <= date(@DatumCena)), 0) END AS Cena,
    CASE WHEN @KojaCena = 'P' AND pl.DanCena = 'D' THEN 'D' ELSE 'N' END AS SoDanok
  FROM KatArt k LEFT JOIN CeniPlanski pl ON pl.rowid = (SELECT p.rowid FROM CeniPlanski p WHERE p.Sifra_Art = k.Sifra_Art
        AND date(p.Vazi_Od) <= date(@DatumCena)
        AND p.Sif_GrOrg IN (SELECT Sif_GrOrg FROM SGrOrg WHERE Sifra_OE = CAST(@Sifra_OeCena AS INTEGER)) ORDER BY p.Vazi_Od DESC LIMIT 1)),
d AS (
  SELECT c.Sifra_Art, ROUND(c.Cena * CASE WHEN @SoDDV = 'D' AND c.SoDanok = 'N' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0
                                          WHEN IFNULL(@SoDDV, 'N') <> 'D' AND c.SoDanok = 'D' THEN 1 / (1 + IFNULL(t.ProcOsn, 0) / 100.0)
                                          ELSE 1 END, 4) AS Cena
  FROM c JOIN KatArt k ON k.Sifra_Art = c.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar)
SELECT r.Sifra_Art, a.ImeArt, r.KontrSer, r.Za_Kolku, date(r.Datum_Sostav) AS Datum_Sostav, r.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera,
    r.Ima_Kolic, r.VodeckiArtikal, d.Cena, ROUND(r.Ima_Kolic * d.Cena, 2) AS Iznos
FROM SostavKontr r LEFT JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Sur
LEFT JOIN d ON d.Sifra_Art = r.Sifra_Sur
WHERE (@Sifra_Art IS NULL OR r.Sifra_Art = @Sifra_Art) AND (@KontrSer IS NULL OR r.KontrSer = @KontrSer)
  AND (@Datum_Od IS NULL OR date(r.Datum_Sostav) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(r.Datum_Sostav) <= date(@Datum_Do))
ORDER BY r.Sifra_Art, r.KontrSer, r.rowid;
