-- Stand-in for SQL Server: procedure SP_PodigniDevNar @Sifra_oe, @Sifra_Nar, @Broj_DevN
-- (BazaDevNar.Smesti, a-devnar): a stored foreign-currency order's header from DevNar.
SELECT * FROM DevNar WHERE Sifra_oe = @Sifra_oe AND Sifra_Nar = @Sifra_Nar AND Broj_DevN = @Broj_DevN;
