-- Stand-in for SQL Server: procedure sp_picklist_artodstilart @Sifra_Art (UnvStil.ArtOdStilArt_Prik; an
-- article field's "/" key on a selected article code with Konfig dalistil D,
-- TugaSifra.CistoPickStilArt): the articles of the same style as article @Sifra_Art (KatArt.alt_ime2),
-- itself among them, with their unit and retail price, by code.
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.malcena AS MalCena, TRIM(a.alt_ime2) AS Stil
FROM KatArt a
WHERE TRIM(IFNULL(a.alt_ime2, '')) <> ''
  AND TRIM(a.alt_ime2) = (SELECT TRIM(b.alt_ime2) FROM KatArt b WHERE b.Sifra_Art = @Sifra_Art)
ORDER BY a.Sifra_Art;
