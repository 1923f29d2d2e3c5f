-- Stand-in for SQL Server: procedure sp_BrisiKredit: deletes a loan (a-kredit; its articles and instalments go first).
DELETE FROM Kredit WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER);
