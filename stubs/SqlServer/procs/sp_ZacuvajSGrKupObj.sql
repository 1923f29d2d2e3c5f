-- Stand-in for SQL Server: procedure sp_ZacuvajSGrKupObj @Sif_GrKup, @Sifra_Kup, @Sifra_Obj
-- (IzvPreglMatic.VnesiGrKup / VnesiGrKupObj, F8 in the grid of a-komint's or a-kobjekt's groups): puts
-- the client (@Sifra_Obj NULL: SGrKup) or its object (SGrKupObj) into the group of clients, once.
INSERT INTO SGrKup (Sif_GrKup, Sifra_Kup)
SELECT rtrim(@Sif_GrKup), rtrim(@Sifra_Kup)
WHERE @Sifra_Obj IS NULL
  AND NOT EXISTS (SELECT 1 FROM SGrKup WHERE Sif_GrKup = rtrim(@Sif_GrKup) AND Sifra_Kup = rtrim(@Sifra_Kup));
INSERT INTO SGrKupObj (Sif_GrKup, Sifra_Kup, Sifra_Obj)
SELECT rtrim(@Sif_GrKup), rtrim(@Sifra_Kup), CAST(@Sifra_Obj AS INTEGER)
WHERE @Sifra_Obj IS NOT NULL
  AND NOT EXISTS (SELECT 1 FROM SGrKupObj WHERE Sif_GrKup = rtrim(@Sif_GrKup) AND Sifra_Kup = rtrim(@Sifra_Kup)
                  AND Sifra_Obj = CAST(@Sifra_Obj AS INTEGER));
