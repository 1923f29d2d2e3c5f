-- Stand-in for SQL Server: procedure sp_PodigniLokOrg @Sifra_LokOrg: one location of sale of the
-- org units (a-lokorg, BazaLokOrg; OrgEd.Sifra_LokOrg) with its group.
SELECT * FROM LokOrg WHERE (@Sifra_LokOrg IS NULL OR Sifra_LokOrg = CAST(@Sifra_LokOrg AS INTEGER));
