-- Stand-in for SQL Server: procedure sp_picklist_artodstil @Sifra_Stil (UnvStil.ArtOdStil_Prik; an
-- article field's "/" key with Konfig dalistil D, TugaSifra.CistoPickStilArt: the articles of the
-- typed or picked style): the articles whose style (KatArt.alt_ime2, a-katart's style field with
-- dalistil) is @Sifra_Stil, with their unit and retail price, by code.
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, a.malcena AS MalCena, TRIM(a.alt_ime2) AS Stil
FROM KatArt a
WHERE TRIM(a.alt_ime2) = TRIM(@Sifra_Stil)
ORDER BY a.Sifra_Art;
