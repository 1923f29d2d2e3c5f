-- Stand-in for SQL Server: procedure sp_Pregled_GrKup_OdKomint (a-komint, MaskKomint's button of the groups
-- of clients, Konfig PrikgrKup; IzvMatic.PregGrKupOdKomint, in the grid): every group of clients (GrKup)
-- with the client @Sifra_Kup, whether the client is in it (Clen D/N, from SGrKup) and VnesiClen, the
-- same at first, which the user types D or N into; F8 in the grid stores the changes
-- (IzvPreglMatic.VnesiGrKup: sp_ZacuvajSGrKupObj, sp_BrisiKomintOdGrKup).
SELECT g.Sif_GrKup, g.ImeGrKup AS Ime_GrKup, rtrim(@Sifra_Kup) AS Sifra_Kup, IFNULL(k.ImeKup, '') AS ImeKup,
       CASE WHEN EXISTS (SELECT 1 FROM SGrKup s WHERE s.Sif_GrKup = g.Sif_GrKup AND s.Sifra_Kup = rtrim(@Sifra_Kup)) THEN 'D' ELSE 'N' END AS Clen,
       CASE WHEN EXISTS (SELECT 1 FROM SGrKup s WHERE s.Sif_GrKup = g.Sif_GrKup AND s.Sifra_Kup = rtrim(@Sifra_Kup)) THEN 'D' ELSE 'N' END AS VnesiClen
FROM GrKup g
LEFT JOIN Komint k ON k.Sifra_Kup = rtrim(@Sifra_Kup)
ORDER BY g.Sif_GrKup;
