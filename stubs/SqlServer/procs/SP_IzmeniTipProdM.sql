-- Stand-in for SQL Server: procedure SP_IzmeniTipProdM (BazaTipProdMesto, a-tipprodmesto): a renamed kind of point of sale.
UPDATE TipProdMesto SET ImeTipProdM = @ImeTipProdM WHERE Sif_TipProdM = @Sif_TipProdM;
