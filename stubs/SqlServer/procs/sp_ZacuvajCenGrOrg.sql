-- Stand-in for SQL Server: procedure sp_ZacuvajCenGrOrg (BazaCenGrOrg.DodatnoNov): the article's
-- price in a group of organizational units, new or changed.
INSERT OR REPLACE INTO CenGrOrg (Sifra_Art, Sif_GrOrg, Cena, Dozv, CenaR, Ispraten)
VALUES (rtrim(@Sifra_Art), rtrim(@Sif_GrOrg), @Cena, @Dozv, COALESCE(@CenaR, 0), @Ispraten);
