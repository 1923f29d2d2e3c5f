-- Stand-in for SQL Server: procedure sp_DajGrOrgSoFinIzvKod @FinIzvKod, @Sif_Grorg (a-grorg with Konfig
-- finizvsys D, a group saved with a financial reports' code: BazaGrOrg.ProveriSoFinIzvKod): the units
-- of the other groups (GrOrg, SGrOrg) that have the same code, with their group.
SELECT s.Sifra_OE AS Sifra_Oe, g.Sif_GrOrg AS Sif_GrOrg
FROM GrOrg g JOIN SGrOrg s ON s.Sif_GrOrg = g.Sif_GrOrg
WHERE g.FinIzvKod = CAST(@FinIzvKod AS INTEGER) AND g.Sif_GrOrg <> @Sif_Grorg
ORDER BY g.Sif_GrOrg, s.Sifra_OE;
