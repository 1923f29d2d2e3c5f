-- Stand-in for SQL Server: procedure sp_DajDobavuvaci, the suppliers for the supplier list of the
-- stocktaking reports (PodgPopis lstDob): the clients that are an article's supplier (KatArt.Kto),
-- code and name.
SELECT k.Sifra_Kup, k.ImeKup FROM Komint k
WHERE EXISTS (SELECT 1 FROM KatArt a WHERE a.Kto = k.Sifra_Kup) ORDER BY k.Sifra_Kup;
