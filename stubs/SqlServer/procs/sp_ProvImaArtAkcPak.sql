-- Stand-in for SQL Server: procedure sp_ProvImaArtAkcPak @Sifra_Art_Paket, @Ozn_Akcija, @Ozn_Akcija_Post
-- OUTPUT (MaskAkciiPromo, a-vnes_akciipromo with Konfig AkciiKolicOgr D: a promotion saved): another
-- promotion that already has the package (AkciiKolic), NULL when none has it.
SELECT (SELECT Ozn_Akcija FROM AkciiKolic WHERE Sifra_Art_Paket = @Sifra_Art_Paket AND Ozn_Akcija <> @Ozn_Akcija
        ORDER BY Ozn_Akcija LIMIT 1) AS Ozn_Akcija_Post;
