-- Stand-in for SQL Server: procedure SP_ZacuvajTipProdMesto (BazaTipProdMesto, a-tipprodmesto): a new kind of point of sale.
INSERT INTO TipProdMesto (Sif_TipProdM, ImeTipProdM) VALUES (@Sif_TipProdM, @ImeTipProdM);
