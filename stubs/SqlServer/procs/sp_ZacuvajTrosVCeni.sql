-- Stand-in for SQL Server: procedure sp_ZacuvajTrosVCeni, a new price of a kind of cost from a date
-- (a-vnes-cen-tros-mest).
INSERT INTO TrosVCeni (Sifra_TrosV, Vazi_Od, Cena) VALUES (@Sifra_TrosV, @Vazi_Od, @Cena);
