-- Stand-in for SQL Server: procedure sp_PodigniAvtKont @Sif_GrOrg, @Sif_GrDok, @Sif_GrOrg_Prima
-- (@Podred) (BazaAvtKont): the automatic accounting rules of a group of units and document group
-- (and receiving group, NULL for none), in their order, each with its account's name and kind
-- (client's, per unit, in currency, by division, by cost centre: Anal).
SELECT a.Sif_GrOrg, a.Sif_GrDok, a.Sif_GrOrg_Prima, a.Sifra_Nal, a.Kto_Anal, IFNULL(k.ImeAnal, '') AS ImeAnal, a.DP, a.Kumul,
       a.FillRazl, a.POsn, a.KojIznos, a.Plus_Minus, a.OrgEd_OdPrima, a.Kto_OdDok, a.Knizi_VoOE, a.Po_Art_Kto,
       IFNULL(k.DaliDev, 'N') AS DaliDev, IFNULL(k.DaliKupuv, 'N') AS DaliKupuv, IFNULL(k.DaliOrg, 'N') AS DaliOrg,
       IFNULL(k.DetalDiv, 'N') AS DetalDiv, IFNULL(k.SoTrosok, 'N') AS SoTrosok, a.Rbr
FROM AvtKont a LEFT JOIN Anal k ON k.Kto_Anal = a.Kto_Anal
WHERE a.Sif_GrOrg = @Sif_GrOrg AND a.Sif_GrDok = @Sif_GrDok AND IFNULL(a.Sif_GrOrg_Prima, '') = IFNULL(@Sif_GrOrg_Prima, '')
ORDER BY a.Rbr;
