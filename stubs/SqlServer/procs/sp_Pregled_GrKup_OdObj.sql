-- Stand-in for SQL Server: procedure sp_Pregled_GrKup_OdObj (a-kobjekt, MaskKObj's button of the groups,
-- Konfig PrikgrKup; IzvMatic.PregGrKupOdObj, in the grid): every group of clients (GrKup) with the
-- object @Sifra_Obj of client @Sifra_Kup, whether the object is in it (Clen D/N, from SGrKupObj) and
-- VnesiClen, the same at first, which the user types D or N into; F8 in the grid stores the changes
-- (IzvPreglMatic.VnesiGrKupObj: sp_ZacuvajSGrKupObj, sp_BrisiObjektOdGrKup).
SELECT g.Sif_GrKup, g.ImeGrKup AS Ime_GrKup, rtrim(@Sifra_Kup) AS Sifra_Kup, CAST(@Sifra_Obj AS INTEGER) AS Sifra_Obj,
       IFNULL(o.ImeObj, '') AS ImeObj,
       CASE WHEN EXISTS (SELECT 1 FROM SGrKupObj s WHERE s.Sif_GrKup = g.Sif_GrKup AND s.Sifra_Kup = rtrim(@Sifra_Kup)
                         AND s.Sifra_Obj = CAST(@Sifra_Obj AS INTEGER)) THEN 'D' ELSE 'N' END AS Clen,
       CASE WHEN EXISTS (SELECT 1 FROM SGrKupObj s WHERE s.Sif_GrKup = g.Sif_GrKup AND s.Sifra_Kup = rtrim(@Sifra_Kup)
                         AND s.Sifra_Obj = CAST(@Sifra_Obj AS INTEGER)) THEN 'D' ELSE 'N' END AS VnesiClen
FROM GrKup g
LEFT JOIN KObj o ON o.Sifra_Kup = rtrim(@Sifra_Kup) AND o.Sifra_Obj = CAST(@Sifra_Obj AS INTEGER)
ORDER BY g.Sif_GrKup;
