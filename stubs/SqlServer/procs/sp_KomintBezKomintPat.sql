-- Stand-in for SQL Server: procedure sp_KomintBezKomintPat (IzvMatic.KomintBezKomintPat,
-- a-komint-bez-komintpat under a-raspr-komintpat): the clients of a range given to no salesman
-- (none in KomintPat), with their address and town.
SELECT k.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto
FROM Komint k
WHERE (@Sifra_Kup_Od IS NULL OR k.Sifra_Kup >= @Sifra_Kup_Od) AND (@Sifra_Kup_Do IS NULL OR k.Sifra_Kup <= @Sifra_Kup_Do)
  AND NOT EXISTS (SELECT 1 FROM KomintPat p WHERE p.Sifra_Kup = k.Sifra_Kup)
ORDER BY k.Sifra_Kup;
