-- Stand-in for SQL Server: procedure sp_BrisiKreditTransakc_Rbr: deletes one transaction of a loan
-- (a-upl_pokredit).
DELETE FROM KreditTransakc WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER)
    AND Rbr_KreditTrans = CAST(@Rbr_KreditTrans AS INTEGER);
