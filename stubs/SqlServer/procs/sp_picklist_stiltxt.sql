-- Stand-in for SQL Server: procedure sp_picklist_stiltxt @Prebaraj (UnvStil.StilTXT_Prik; the style pick
-- list of a "StilTXT" field, a-prom-cena-stil / a-preg-zal-stil, and of an article field's "/" key in
-- a-katart's screens with Konfig dalistil D): the styles (Stil, a-stilovi) whose name holds the
-- typed text, with how many articles carry the style (KatArt.alt_ime2, the article's style with
-- dalistil), by name.
SELECT s.Sifra_Stil AS Stil, s.ImeStil,
       (SELECT COUNT(*) FROM KatArt a WHERE TRIM(a.alt_ime2) = s.Sifra_Stil) AS BrArt
FROM Stil s
WHERE IFNULL(@Prebaraj, '') = '' OR s.ImeStil LIKE '%' || @Prebaraj || '%' OR s.Sifra_Stil LIKE '%' || @Prebaraj || '%'
ORDER BY s.ImeStil, s.Sifra_Stil;
