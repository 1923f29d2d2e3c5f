-- Stand-in for SQL Server: procedure SP_IzmeniKatSpecTipMat, a kind of packaging material changed.
UPDATE KatSpecTipMat SET ImeTipMat = @ImeTipMat, Povratna = @Povratna, Param1 = @Param1, Param2 = @Param2,
    Aktiven = @Aktiven, Tip = @Tip WHERE Sifra_TipMat = @Sifra_TipMat;
