-- Stand-in for SQL Server: procedure sp_BrisiKreditStavki: removes a loan's articles before they are written again (a-kredit).
DELETE FROM KreditStavki WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER);
