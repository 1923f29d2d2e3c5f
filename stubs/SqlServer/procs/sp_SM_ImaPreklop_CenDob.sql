-- Stand-in for SQL Server: procedure sp_SM_ImaPreklop_CenDob, another active price list of the
-- supplier of the same kind (regular/action) whose validity overlaps @Vazi_Od..@Vazi_Do
-- (a-sm-cendob, BazaTenokSMCenDob.ImaPreklopuvanje): its id and how many there are.
SELECT COALESCE(MAX(SMCenDobID), 0) AS SMCenDobID_Preklop, COUNT(*) AS Kolku_Preklop
FROM SMCenDob WHERE Sifra_Kup = @Sifra_Kup AND SMCenDobID <> @SmCenDobId AND TipRedAkc = @TipRedAkc AND Aktiven = 'D'
  AND @Aktiven = 'D' AND date(Vazi_Od) <= date(@Vazi_Do) AND date(Vazi_Do) >= date(@Vazi_Od);
