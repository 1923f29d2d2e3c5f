-- Stand-in for SQL Server: procedure sp_PodigniKatSpecTipMat, a kind of packaging material by its
-- code (a-vid-mat-pak, BazaKatSpecTipMat).
SELECT Sifra_TipMat, ImeTipMat, Povratna, Param1, Param2, Aktiven, Tip FROM KatSpecTipMat WHERE Sifra_TipMat = @Sifra_TipMat;
