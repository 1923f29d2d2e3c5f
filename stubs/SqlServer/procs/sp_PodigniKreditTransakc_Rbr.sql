-- Stand-in for SQL Server: procedure sp_PodigniKreditTransakc_Rbr: one transaction of a loan by its
-- number (a-upl_pokredit, BazaKreditTrans).
SELECT * FROM KreditTransakc WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER)
    AND Rbr_KreditTrans = CAST(@Rbr_KreditTrans AS INTEGER);
