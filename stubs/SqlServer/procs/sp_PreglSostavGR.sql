-- Stand-in for SQL Server: procedure sp_PreglSostavGR (a-preg_sost_GR): the recipes (SostavKontr)
-- of article @Sifra_Art and recipe code @KontrSer dated in the period (NULL: any), each material
-- with its quantity for the batch Za_Kolku, valued at the purchase price (@KojaCena 'N'/'P' the
-- catalogue's Nabavna, 'S' its planned price SpeCena; NULL: no value), with the material's tax when
-- @SoDDV is 'D'. @DatumCena and @Sifra_OeCena change nothing: those catalogue prices are one per article, not by unit or date.
SELECT r.Sifra_Art, a.ImeArt, r.KontrSer, r.Za_Kolku, date(r.Datum_Sostav) AS Datum_Sostav, r.Sifra_Sur, k.ImeArt AS ImeSur, k.EdMera,
    r.Ima_Kolic, r.VodeckiArtikal,
    CASE WHEN @KojaCena IS NULL THEN NULL WHEN @KojaCena = 'S' THEN k.SpeCena ELSE k.Nabavna END
        * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END AS Cena,
    CASE WHEN @KojaCena IS NULL THEN NULL ELSE ROUND(r.Ima_Kolic * CASE WHEN @KojaCena = 'S' THEN k.SpeCena ELSE k.Nabavna END
        * CASE WHEN @SoDDV = 'D' THEN 1 + IFNULL(t.ProcOsn, 0) / 100.0 ELSE 1 END, 2) END AS Iznos
FROM SostavKontr r LEFT JOIN KatArt a ON a.Sifra_Art = r.Sifra_Art LEFT JOIN KatArt k ON k.Sifra_Art = r.Sifra_Sur
LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE (@Sifra_Art IS NULL OR r.Sifra_Art = @Sifra_Art) AND (@KontrSer IS NULL OR r.KontrSer = @KontrSer)
  AND (@Datum_Od IS NULL OR date(r.Datum_Sostav) >= date(@Datum_Od)) AND (@Datum_Do IS NULL OR date(r.Datum_Sostav) <= date(@Datum_Do))
ORDER BY r.Sifra_Art, r.KontrSer, r.rowid;
