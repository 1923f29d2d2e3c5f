-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenArtNab_1, one purchase price list of an
-- article by its id (a-sm-cenartnab, BazaTenokSMCenArtNab.PodigniCenGlava_1).
SELECT n.*, SMCenArtNabID AS SmCenArtNabId, SMCenArtNab_Ime AS SmCenArtNab_Ime, Aktiven AS SmCenArtNabAktiven, SMCenArtNabGrupenID AS SmCenArtNabGrupenID
FROM SMCenArtNab n WHERE Sifra_Art = @Sifra_Art AND SMCenArtNabID = @SmCenArtNabId;
