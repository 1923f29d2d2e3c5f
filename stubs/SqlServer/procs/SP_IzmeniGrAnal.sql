-- Stand-in for SQL Server: procedure SP_IzmeniGrAnal (BazaGrAnal, a-granal): a changed group of analytical accounts.
UPDATE GrAnal SET ImeGrAn = @ImeGrAn, ImeGrAn2 = @ImeGrAn2, SImeGrAn = @SImeGrAn, SImeGrAn2 = @SImeGrAn2 WHERE Kto_GrAn = @Kto_GrAn;
