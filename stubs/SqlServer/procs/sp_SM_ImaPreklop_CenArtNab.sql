-- Stand-in for SQL Server: procedure sp_SM_ImaPreklop_CenArtNab, another active purchase price
-- list of the article of the same kind (regular/action) overlapping @Vazi_Od..@Vazi_Do
-- (a-sm-cenartnab, BazaTenokSMCenArtNab.ImaPreklopuvanje): its id and how many there are.
SELECT COALESCE(MAX(SMCenArtNabID), 0) AS SMCenArtNabID_Preklop, COUNT(*) AS Kolku_Preklop
FROM SMCenArtNab WHERE Sifra_Art = @Sifra_Art AND SMCenArtNabID <> @SmCenArtNabId AND TipRedAkc = @TipRedAkc AND Aktiven = 'D'
  AND @Aktiven = 'D' AND date(Vazi_Od) <= date(@Vazi_Do) AND date(Vazi_Do) >= date(@Vazi_Od);
