-- Stand-in for SQL Server: procedure SP_ZacuvajGrAnal (BazaGrAnal, a-granal): a new group of analytical accounts.
INSERT INTO GrAnal (Kto_GrAn, ImeGrAn, ImeGrAn2, SImeGrAn, SImeGrAn2) VALUES (@Kto_GrAn, @ImeGrAn, @ImeGrAn2, @SImeGrAn, @SImeGrAn2);
