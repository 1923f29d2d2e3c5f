-- Stand-in for SQL Server: procedure sp_Stavi_StatusNar @Sifra_OE, @Sifra_Nar, @Broj_Nar, @Stat_Dok_Nar
-- (ObrStatNar.StaviStatusNar): 'N' sends an order for preparation, 'I' recalls it.
UPDATE Naracki SET Stat_Dok_Nar = @Stat_Dok_Nar, Datum_Izm = datetime('now', 'localtime')
WHERE Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER) AND Broj_nar = CAST(@Broj_Nar AS INTEGER);
