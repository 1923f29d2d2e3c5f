-- Stand-in for SQL Server: procedure sp_picklist_stilsifra @Prebaraj (UnvStil.StilSifri_Prik; the style
-- pick list by code of a "StilSifra" field and of an article field's "/" key with Konfig dalistil D,
-- TugaSifra.CistoPickStil): the styles (Stil, a-stilovi) whose code starts with the typed text or
-- whose name holds it, with how many articles carry the style (KatArt.alt_ime2), by code.
SELECT s.Sifra_Stil AS Stil, s.ImeStil,
       (SELECT COUNT(*) FROM KatArt a WHERE TRIM(a.alt_ime2) = s.Sifra_Stil) AS BrArt
FROM Stil s
WHERE IFNULL(@Prebaraj, '') = '' OR s.Sifra_Stil LIKE @Prebaraj || '%' OR s.ImeStil LIKE '%' || @Prebaraj || '%'
ORDER BY s.Sifra_Stil;
