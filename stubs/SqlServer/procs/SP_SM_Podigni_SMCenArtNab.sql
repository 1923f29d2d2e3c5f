-- Stand-in for SQL Server: procedure SP_SM_Podigni_SMCenArtNab, an article's purchase price lists,
-- the newest first (a-sm-cenartnab, BazaTenokSMCenArtNab.PodigniCenGlava).
SELECT n.*, SMCenArtNabID AS SmCenArtNabId, SMCenArtNab_Ime AS SmCenArtNab_Ime, Aktiven AS SmCenArtNabAktiven, SMCenArtNabGrupenID AS SmCenArtNabGrupenID
FROM SMCenArtNab n WHERE Sifra_Art = @Sifra_Art ORDER BY Vazi_Od DESC, SMCenArtNabID DESC;
