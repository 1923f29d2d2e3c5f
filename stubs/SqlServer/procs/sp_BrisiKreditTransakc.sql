-- Stand-in for SQL Server: procedure sp_BrisiKreditTransakc: removes a loan's instalments (a-kredit, on delete).
DELETE FROM KreditTransakc WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER);
