-- Stand-in for SQL Server: procedure sp_NajdiNarednaKreditTrans @Sifra_Oe, @Broj_Kredit, @Rbr OUTPUT:
-- the loan's highest transaction number (a-upl_pokredit proposes the next one).
SELECT IFNULL(MAX(Rbr_KreditTrans), 0) AS Rbr FROM KreditTransakc
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Broj_kredit = CAST(@Broj_Kredit AS INTEGER);
