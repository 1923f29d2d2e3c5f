-- Stand-in for SQL Server: procedure sp_PodigniKreditTransakc: a loan's instalments and payments (a-kredit).
SELECT * FROM KreditTransakc WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER) ORDER BY Rbr_KreditTrans;
