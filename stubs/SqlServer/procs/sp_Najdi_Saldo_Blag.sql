-- Stand-in for SQL Server: procedure sp_Najdi_Saldo_Blag @Sifra_Nal, @Broj_Nal, @SaldoDat OUTPUT
-- (BazaKasStav.SaldoBlag): the balance of the cash book or account up to that statement.
SELECT COALESCE(SUM(Dolzi) - SUM(Pobaruva), 0) AS SaldoDat FROM KasStav
WHERE Sifra_Nal = CAST(@Sifra_Nal AS INTEGER) AND Broj_Nal <= CAST(@Broj_Nal AS INTEGER);
