-- Stand-in for SQL Server: procedure SP_SM_Podigni_GrOrg_Za_Art (a-sm-cenartprod, "po org. ed." on
-- a price with no unit groups' prices yet: BazaTenokSMCenArtProd.PodigniGrOrgZaArt): the active
-- groups of units, each a row for article @Sifra_Art's price in that group.
SELECT Sif_GrOrg, Ime_GrOrg FROM GrOrg WHERE COALESCE(Aktivna, 'D') <> 'N' ORDER BY Sif_GrOrg;
