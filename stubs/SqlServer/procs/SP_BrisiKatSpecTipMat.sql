-- Stand-in for SQL Server: procedure SP_BrisiKatSpecTipMat, a kind of packaging material deleted.
DELETE FROM KatSpecTipMat WHERE Sifra_TipMat = @Sifra_TipMat;
