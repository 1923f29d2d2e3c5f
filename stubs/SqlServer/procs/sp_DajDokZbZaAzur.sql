-- Stand-in for SQL Server: procedure sp_DajDokZbZaAzur @Sifra_oe, @Sifra_Dok, @BrDokOd, @BrDokDo,
-- @Datum_Od, @Datum_Do, @Sifra_Prim, @Sifra_Kup: the summary documents (DokrZb, a type with TipDok
-- Dali_Accru D) not yet posted (no journal number), each filter NULL for all, with what their
-- posting takes (obrKniz.AzurDok); a summary document has no receiving unit. With
-- @OdrediImaPovDivVoDok D (divisions by articles) BrDiv counts the divisions of its documents'
-- articles (one without a division counting as one more), Sifra_Div_OdArt the division of them all.
SELECT z.DokrZbID, z.Sifra_OE, z.Broj_Dok, IFNULL(z.Identif_Br, '') AS Identif_br, z.Datum_Dok,
       IFNULL(z.Danok1, 0) AS Danok1, IFNULL(z.Danok2, 0) AS Danok2, IFNULL(z.Toc200, 0) AS Toc200, IFNULL(z.Opis, '') AS Opis,
       IFNULL(z.Sifra_Kup, '') AS Sifra_kup, z.Kto, z.Rok_Dosp AS Rok, z.Kasa, z.Sifra_Pat, t.Sif_GrDok,
       NULL AS Sifra_Div, NULL AS Sifra_TrosM,
       CASE WHEN @OdrediImaPovDivVoDok = 'D' THEN MAX(1, (SELECT COUNT(DISTINCT IFNULL(a.Sifra_Div, '')) FROM DokrZbSta c JOIN Stavr s ON s.DokrID = c.DokrID JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
           WHERE c.Sifra_OE = z.Sifra_OE AND c.Sifra_Dok = z.Sifra_Dok AND c.Broj_Dok = z.Broj_Dok)) ELSE 1 END AS BrDiv,
       k.Kto_Anal AS Kto_AnalKup, NULL AS Sifra_OE_Mas,
       CASE WHEN @OdrediImaPovDivVoDok = 'D' THEN (SELECT MAX(a.Sifra_Div) FROM DokrZbSta c JOIN Stavr s ON s.DokrID = c.DokrID JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
           WHERE c.Sifra_OE = z.Sifra_OE AND c.Sifra_Dok = z.Sifra_Dok AND c.Broj_Dok = z.Broj_Dok) END AS Sifra_Div_OdArt
FROM DokrZb z JOIN TipDok t ON t.Sifra_dok = z.Sifra_Dok LEFT JOIN Komint k ON k.Sifra_Kup = z.Sifra_Kup
WHERE z.Sifra_Dok = @Sifra_Dok AND IFNULL(z.Broj_Nal, 0) = 0
  AND (@Sifra_oe IS NULL OR z.Sifra_OE = CAST(@Sifra_oe AS INTEGER))
  AND (@BrDokOd IS NULL OR z.Broj_Dok >= CAST(@BrDokOd AS INTEGER)) AND (@BrDokDo IS NULL OR z.Broj_Dok <= CAST(@BrDokDo AS INTEGER))
  AND date(z.Datum_Dok) >= date(@Datum_Od) AND date(z.Datum_Dok) <= date(@Datum_Do)
  AND (@Sifra_Kup IS NULL OR z.Sifra_Kup = @Sifra_Kup)
ORDER BY z.Sifra_OE, z.Broj_Dok;
