-- Stand-in for SQL Server: procedure SP_ZacuvajDozvOrgArt @Sif_GrOrg and one of @Sifra_Gr,
-- @Sifra_Podg, @Tuga_Sini, @Sifra_Od with @Sifra_Do (BazaDozvOrgArt, a-dozvorgart): what a group of
-- units may work with.
INSERT INTO DozvOrgArt (Sif_GrOrg, Sifra_Gr, Sifra_Podg, Tuga_Sini, Sifra_Od, Sifra_Do)
VALUES (@Sif_GrOrg, @Sifra_Gr, @Sifra_Podg, @Tuga_Sini, @Sifra_Od, @Sifra_Do);
