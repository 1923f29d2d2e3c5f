-- Stand-in for SQL Server: procedure sp_PreglKatSpecPakuv, the articles' packaging components with
-- their kind of material (a-proizv_spec_pak, IzvMatic.PregKatSpecPakuv), filtered by article range,
-- group, subgroup, division, brand (sifra_drg), brand group (@Sifra_ZBrand: the brands of DrgPodel1),
-- article marks Drugo1..7, location, supplier account and kind of material.
SELECT p.Sifra_Art, a.ImeArt, a.EdMera, p.Vid_Pakuv, p.Sifra_TipMat, t.ImeTipMat, t.Povratna, p.Opis_Komp, p.Tezina, p.Datum
FROM KatSpecPakuv p JOIN KatArt a ON a.Sifra_Art = p.Sifra_Art
LEFT JOIN KatSpecTipMat t ON t.Sifra_TipMat = p.Sifra_TipMat LEFT JOIN Podgrupi g ON g.Sifra_Podg = a.Sifra_Podg
WHERE (@Sifra_Art_Od IS NULL OR p.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR p.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg) AND (@Sifra_Gr IS NULL OR g.Sifra_Gr = @Sifra_Gr)
  AND (@Sifra_Div IS NULL OR a.Sifra_Div = @Sifra_Div) AND (@Lokacija IS NULL OR a.Lokacija = @Lokacija)
  AND (@Kto IS NULL OR a.Kto = @Kto) AND (@Sifra_TipMat IS NULL OR p.Sifra_TipMat = @Sifra_TipMat)
  AND (@Sifra_Drg IS NULL OR a.sifra_drg = @Sifra_Drg)
  AND (@Sifra_ZBrand IS NULL OR a.sifra_drg IN (SELECT Sifra_Drg FROM DrgPodel WHERE Sifra_drg1 || '' = @Sifra_ZBrand || ''))
  AND (@Drugo1 IS NULL OR a.Drugo1 = @Drugo1) AND (@Drugo2 IS NULL OR a.Drugo2 = @Drugo2) AND (@Drugo3 IS NULL OR a.Drugo3 = @Drugo3)
  AND (@Drugo4 IS NULL OR a.Drugo4 = @Drugo4) AND (@Drugo5 IS NULL OR a.Drugo5 = @Drugo5) AND (@Drugo6 IS NULL OR a.Drugo6 = @Drugo6)
  AND (@Drugo7 IS NULL OR a.Drugo7 = @Drugo7)
ORDER BY p.Sifra_Art, p.rowid;
