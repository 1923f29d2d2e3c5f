-- Stand-in for SQL Server: procedure SP_PostaviStatNar @Sifra_Oe, @Sifra_Nar, @Broj_Nar, @Stat_Nar
-- (UnvStatNar.PostaviStatNar; a-nar_pat printing a buyer's order of type 10 with Konfig
-- spec_narac_kup sets P, printed): the order's status (Naracki.Stat_Nar).
UPDATE Naracki SET Stat_Nar = @Stat_Nar
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Broj_Nar AS INTEGER);
