-- Stand-in for SQL Server: procedure sp_PregledKomintPat (IzvMatic.PreglKomintPat, a-pregl-komintpat
-- under a-raspr-komintpat): the clients given to salesmen (KomintPat), of a range of clients and a
-- salesman (or all), with their names and the client's town.
SELECT CAST(p.Sifra_Pat AS INTEGER) AS Sifra_Pat, t.ImePat, p.Sifra_Kup, k.ImeKup, k.SMesto, p.Sifra_Obj
FROM KomintPat p LEFT JOIN Patnici t ON t.Sifra_Pat = p.Sifra_Pat LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
WHERE (@Komint_Od IS NULL OR p.Sifra_Kup >= @Komint_Od) AND (@Komint_Do IS NULL OR p.Sifra_Kup <= @Komint_Do)
  AND (@Patnik IS NULL OR p.Sifra_Pat = @Patnik)
ORDER BY CAST(p.Sifra_Pat AS INTEGER), p.Sifra_Kup;
