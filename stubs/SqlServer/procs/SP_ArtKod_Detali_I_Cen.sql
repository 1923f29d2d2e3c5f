-- Stand-in for SQL Server: procedure SP_ArtKod_Detali_I_Cen @Sifra_Oe, @Nom, @Sifra_Art, @Sifra_Dob, @VratiDokCena,
-- @DaliPriem, @Sifra_Nar, @VratiIntelPromet (UnvSM.NajdiArtiklUnv; an order's item (a-nar_prod, a-profak,
-- MaskNarStavki) with Konfig DM5 D or upmal): the article found by its code, or by its barcode (KatArt.Nom)
-- when no code is given: its catalogue data (name, tariff and its tax rate, unit, purchase and sales price,
-- supplier KatArt.kto and its name, stock limits), its stock in unit @Sifra_Oe and what the unit sold of it
-- (Stavr, in V / out I), the multiple it is ordered in (KatArt.MultiFaktorNar; no minimum quantity is kept)
-- and its error code: 21 ("may not be ordered") when an order (@DaliPriem N) falls outside its ordering
-- period (Datum_Art_MozeNar_Poc .. _Kr), else 0. No row for an unknown article.
SELECT a.Sifra_Art AS sifra_art, a.ImeArt AS imeart, a.Sifra_Tar, COALESCE(a.imakomerc, 0) AS ImaKomerc, 0 AS Uces,
       COALESCE(a.Nabavna, 0) AS Nabavna, COALESCE((SELECT r.KrajnaCena FROM RazlCeni r WHERE r.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND r.Sifra_Art = a.Sifra_Art ORDER BY r.RDokID DESC LIMIT 1), a.Cena, 0) AS DokCena, COALESCE(t.ProcOsn, 0) AS ProcOsn, a.EdMera,
       COALESCE(a.Aktiven, 'D') AS DozvArt, a.kto AS Sifra_Dob,
       COALESCE((SELECT SUM(CASE WHEN s.VlIzl = 'V' THEN s.Kolic WHEN s.VlIzl = 'I' THEN -s.Kolic ELSE 0 END) FROM Stavr s
                 WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.Sifra_Art = a.Sifra_Art), 0) AS Zaliha,
       COALESCE((SELECT SUM(s.Kolic) FROM Stavr s WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.Sifra_Art = a.Sifra_Art AND s.VlIzl = 'I'), 0) AS KolicStavr,
       COALESCE((SELECT SUM(s.Kolic) FROM Stavr s WHERE s.Sifra_OE = CAST(@Sifra_Oe AS INTEGER) AND s.Sifra_Art = a.Sifra_Art AND s.VlIzl = 'I'), 0) AS KolicPromet,
       a.SMin_sost AS SMin_Sost, a.SOpt_sost AS SOpt_Sost, a.SMax_sost AS SMax_Sost, a.kto AS Kto, k.ImeKup AS ImeDob,
       COALESCE(a.MultiFaktorNar, 0) AS KolicZaNar, 0 AS MinKolicNar,
       CASE WHEN COALESCE(@DaliPriem, 'N') = 'N'
                 AND ((a.Datum_Art_MozeNar_Poc IS NOT NULL AND date(a.Datum_Art_MozeNar_Poc) > date('now'))
                      OR (a.Datum_Art_MozeNar_Kr IS NOT NULL AND date(a.Datum_Art_MozeNar_Kr) < date('now'))) THEN 21 ELSE 0 END AS KodGreska
FROM KatArt a LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar LEFT JOIN Komint k ON k.Sifra_Kup = a.kto
WHERE (@Sifra_Art IS NOT NULL AND a.Sifra_Art = @Sifra_Art) OR (@Sifra_Art IS NULL AND a.Nom = @Nom)
LIMIT 1;
