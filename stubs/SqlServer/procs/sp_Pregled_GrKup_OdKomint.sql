-- Stand-in for SQL Server: procedure sp_Pregled_GrKup_OdKomint (a-komint, MaskKomint's button of the
-- groups of clients, IzvMatic.PregGrKupOdKomint): the groups of clients (GrKup) that hold the client
-- @Sifra_Kup (SGrKup), with how many clients each holds.
SELECT g.Sif_GrKup, g.ImeGrKup, IFNULL(g.Aktivna, 'D') AS Aktivna, s.Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup,
       (SELECT COUNT(*) FROM SGrKup c WHERE c.Sif_GrKup = g.Sif_GrKup) AS BrKomint
FROM SGrKup s
JOIN GrKup g ON g.Sif_GrKup = s.Sif_GrKup
LEFT JOIN Komint k ON k.Sifra_Kup = s.Sifra_Kup
WHERE s.Sifra_Kup = rtrim(@Sifra_Kup)
ORDER BY g.Sif_GrKup;
