-- Stand-in for SQL Server: procedure sp_PodigniDokrZbSta @Sifra_OE, @Sifra_Dok, @Broj_Dok
-- (BazaDokrZb.PodigniDodatno): the delivery notes of a collective invoice in their order.
SELECT Rbr, DokrID FROM DokrZbSta
WHERE Sifra_OE = CAST(@Sifra_OE AS INTEGER) AND Sifra_Dok = CAST(@Sifra_Dok AS INTEGER) AND Broj_Dok = @Broj_Dok ORDER BY Rbr;
