-- Stand-in for SQL Server: procedure SP_ZacuvajKatSpecTipMat, a new kind of packaging material.
INSERT INTO KatSpecTipMat (Sifra_TipMat, ImeTipMat, Povratna, Param1, Param2, Aktiven, Tip)
VALUES (@Sifra_TipMat, @ImeTipMat, @Povratna, @Param1, @Param2, @Aktiven, @Tip);
