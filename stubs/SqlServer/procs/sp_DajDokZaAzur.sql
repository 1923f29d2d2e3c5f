-- Stand-in for SQL Server: procedure sp_DajDokZaAzur @Sifra_oe, @Sifra_Dok, @BrDokOd, @BrDokDo,
-- @Datum_Od, @Datum_Do, @Sifra_Prim, @Sifra_Kup: the goods documents of a type not yet posted
-- (no journal number), each filter NULL for all, with what their posting takes (obrKniz.AzurDok);
-- with @OdrediImaPovDivVoDok D (divisions by articles) BrDiv counts its articles' divisions (one
-- without a division counting as one more) and Sifra_Div_OdArt gives the division of them all.
-- Konfig's choices: @SamoLikvidirani 'D' (likvid_mag) only the liquidated documents (Likvid D), 'L'
-- those of the types in @AzSamoTipDokLikv only when liquidated; @TipDFiscSamoPecKnz 'D' a fiscal
-- type's documents (TipDok DaliFisc D) only once their fiscal receipt is printed (Pec_Fisc); @DivOdPat
-- 'D' the division of the document's salesman (Patnici), where he has one.
SELECT d.DokrID, IFNULL(d.Imadodatna, '') AS ImaDodatna, d.Sifra_Prim, d.Sifra_Za, d.VlIzl, d.Sifra_Nivo, d.KasaPoDDV,
       d.Sifra_oe AS Sifra_OE, d.Broj_dok AS Broj_Dok, IFNULL(d.Identif_Br, '') AS Identif_br, d.Datum_dok AS Datum_Dok,
       d.Danok1, d.Danok2, d.Toc200, IFNULL(d.Opis, '') AS Opis, IFNULL(d.Sifra_Kup, '') AS Sifra_kup, d.Kto, d.Rok, d.Kasa,
       d.Sifra_Pat, t.Sif_GrDok,
       CASE WHEN @DivOdPat = 'D' THEN COALESCE((SELECT p.Sifra_Div FROM Patnici p WHERE p.Sifra_Pat = d.Sifra_Pat), d.Sifra_Div) ELSE d.Sifra_Div END AS Sifra_Div, d.Sifra_TrosM,
       CASE WHEN @OdrediImaPovDivVoDok = 'D' THEN MAX(1, (SELECT COUNT(DISTINCT IFNULL(a.Sifra_Div, '')) FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art WHERE s.DokrID = d.DokrID)) ELSE 1 END AS BrDiv,
       k.Kto_Anal AS Kto_AnalKup, NULL AS Sifra_OE_Mas,
       CASE WHEN @OdrediImaPovDivVoDok = 'D' THEN (SELECT MAX(a.Sifra_Div) FROM Stavr s JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art WHERE s.DokrID = d.DokrID) END AS Sifra_Div_OdArt
FROM Dokr d JOIN TipDok t ON t.Sifra_dok = d.Sifra_dok LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE d.Sifra_dok = @Sifra_Dok AND IFNULL(d.Broj_nal, 0) = 0
  AND (@Sifra_oe IS NULL OR d.Sifra_oe = CAST(@Sifra_oe AS INTEGER))
  AND (@BrDokOd IS NULL OR d.Broj_dok >= CAST(@BrDokOd AS INTEGER)) AND (@BrDokDo IS NULL OR d.Broj_dok <= CAST(@BrDokDo AS INTEGER))
  AND date(d.Datum_dok) >= date(@Datum_Od) AND date(d.Datum_dok) <= date(@Datum_Do)
  AND (@Sifra_Prim IS NULL OR d.Sifra_Prim = CAST(@Sifra_Prim AS INTEGER)) AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup)
  AND (IFNULL(@SamoLikvidirani, '') NOT IN ('D', 'L') OR IFNULL(d.Likvid, '') = 'D'
       OR (@SamoLikvidirani = 'L' AND ',' || replace(IFNULL(@AzSamoTipDokLikv, ''), ' ', '') || ',' NOT LIKE '%,' || d.Sifra_dok || ',%'))
  AND (IFNULL(@TipDFiscSamoPecKnz, '') <> 'D' OR IFNULL(t.DaliFisc, 'N') <> 'D' OR IFNULL(d.Pec_Fisc, 0) <> 0)
ORDER BY d.Sifra_oe, d.Broj_dok;
