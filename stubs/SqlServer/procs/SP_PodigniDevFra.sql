-- Stand-in for SQL Server: procedure SP_PodigniDevFra @Sifra_oe, @Sifra_dok, @Broj_Devf
-- (BazaDevFra.Smesti, a-devfri): a stored foreign-currency invoice's header from DevFra with the
-- name of its object.
SELECT f.*, '' AS ImeObj FROM DevFra f WHERE f.Sifra_oe = @Sifra_oe AND f.Sifra_dok = @Sifra_dok AND f.Broj_DevF = @Broj_Devf;
