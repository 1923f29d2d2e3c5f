-- Stand-in for SQL Server: procedure sp_PodigniKomintPatPat @Sifra_Pat: the clients (and their
-- objects) a salesman is given (a-komintpat, BazaKomintPat): the key from the first row (no row:
-- a new list), then each client with its name.
SELECT p.Sifra_Pat, p.Sifra_Kup, k.ImeKup, p.Sifra_Obj, '' AS ImeObj
FROM KomintPat p LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
WHERE p.Sifra_Pat = rtrim(@Sifra_Pat)
ORDER BY p.rowid;
