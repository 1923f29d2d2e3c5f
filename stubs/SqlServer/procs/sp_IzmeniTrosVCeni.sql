-- Stand-in for SQL Server: procedure sp_IzmeniTrosVCeni, the price of a kind of cost from a date
-- (a-vnes-cen-tros-mest, BazaTrosVCeni.ParamIzm).
UPDATE TrosVCeni SET Cena = @Cena WHERE Sifra_TrosV = @Sifra_TrosV AND date(Vazi_Od) = date(@Vazi_Od);
