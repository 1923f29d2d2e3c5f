-- Stand-in for SQL Server: procedure sp_BrisiKomintOdGrKup @Sif_GrKup, @Sifra_Kup (IzvPreglMatic.VnesiGrKup,
-- F8 in the grid of a-komint's groups of clients): takes the client out of the group (SGrKup).
DELETE FROM SGrKup WHERE Sif_GrKup = rtrim(@Sif_GrKup) AND Sifra_Kup = rtrim(@Sifra_Kup);
