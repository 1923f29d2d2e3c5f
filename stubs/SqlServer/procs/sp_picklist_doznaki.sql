-- Stand-in for SQL Server: procedure sp_picklist_doznaki [@Sifra_Firma, @Sifra_Banka, @Sifra_Kup]
-- (BazaDoznaki.Doznaki_Prik, a-1450: the list of stored payment orders abroad, "pick"): the stored
-- orders (Doznaki) of the ordering client, its bank and the beneficiary client when given, with the
-- beneficiary's name (the first line of "Vo korist"), currency and total amount; newest first.
SELECT Broj_Doznaka,
       COALESCE(NULLIF(Ime1Kup, ''), CASE WHEN instr(IFNULL(Vo_Korist, ''), char(13)) > 0 THEN substr(Vo_Korist, 1, instr(Vo_Korist, char(13)) - 1)
                                          WHEN instr(IFNULL(Vo_Korist, ''), char(10)) > 0 THEN substr(Vo_Korist, 1, instr(Vo_Korist, char(10)) - 1)
                                          ELSE IFNULL(Vo_Korist, '') END) AS ImeKorisnik,
       Datum, Dat_Dosp, Sif_Nalogodav, Sif_Banka, Sifra_Kup_Za, KojaVal, Nalog_Opis,
       IFNULL(Izn_Val1, 0) + IFNULL(Izn_Val2, 0) + IFNULL(Izn_Val3, 0) + IFNULL(Izn_Val4, 0) + IFNULL(Izn_Val5, 0) AS Iznos
FROM Doznaki
WHERE (@Sifra_Firma IS NULL OR Sif_Nalogodav = @Sifra_Firma)
  AND (@Sifra_Banka IS NULL OR Sif_Banka = @Sifra_Banka)
  AND (@Sifra_Kup IS NULL OR Sifra_Kup_Za = @Sifra_Kup)
ORDER BY Broj_Doznaka DESC;
