-- Stand-in for SQL Server: procedure sp_PodigniPresmGrupa, a client's groups for calculation
-- (a-presm_grupi, BazaPresmGrupi); without @Sifra_Kup every client's groups with the client's
-- name (a-pregl_presm_grupi, IzvMatic.PreglPresmGrupi).
SELECT p.Sifra_Kup, k.ImeKup, p.Broj_PresmGrupa, p.Ime_PresmGrupa, 0 AS RETURN_VALUE
FROM PresmGrupa p LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
WHERE @Sifra_Kup IS NULL OR p.Sifra_Kup = @Sifra_Kup
ORDER BY p.Sifra_Kup, p.Broj_PresmGrupa;
