-- Stand-in for SQL Server: procedure sp_BrisiObjektOdGrKup @Sif_GrKup, @Sifra_Kup, @Sifra_Obj
-- (IzvPreglMatic.VnesiGrKupObj, F8 in the grid of a-kobjekt's groups): takes the client's object out of
-- the group of clients (SGrKupObj).
DELETE FROM SGrKupObj WHERE Sif_GrKup = rtrim(@Sif_GrKup) AND Sifra_Kup = rtrim(@Sifra_Kup) AND Sifra_Obj = CAST(@Sifra_Obj AS INTEGER);
