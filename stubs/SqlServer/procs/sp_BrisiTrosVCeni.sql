-- Stand-in for SQL Server: procedure sp_BrisiTrosVCeni, the price of a kind of cost from a date.
DELETE FROM TrosVCeni WHERE Sifra_TrosV = @Sifra_TrosV AND date(Vazi_Od) = date(@Vazi_Od);
