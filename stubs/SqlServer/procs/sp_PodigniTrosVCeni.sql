-- Stand-in for SQL Server: procedure sp_PodigniTrosVCeni, the price of a kind of cost valid from a
-- date (a-vnes-cen-tros-mest, BazaTrosVCeni); no row when none is stored for that day.
SELECT Sifra_TrosV, Vazi_Od, Cena FROM TrosVCeni WHERE (@Sifra_TrosV IS NULL OR Sifra_TrosV = @Sifra_TrosV) AND (@Vazi_Od IS NULL OR date(Vazi_Od) = date(@Vazi_Od));
