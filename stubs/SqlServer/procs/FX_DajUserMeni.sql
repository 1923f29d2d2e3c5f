-- Stand-in for SQL Server: procedure FX_DajUserMeni @Sifra_Meni. Menu rows PodMeni, Moznost of
-- a privilege menu, grouped by PodMeni in menu order.
SELECT PodMeni, Moznost FROM Priv_Meni WHERE Sifra_Meni = @Sifra_Meni ORDER BY Rbr;
