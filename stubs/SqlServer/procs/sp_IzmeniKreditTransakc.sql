-- Stand-in for SQL Server: procedure sp_IzmeniKreditTransakc: changes one transaction of a loan
-- (a-upl_pokredit): instalment or payment, rate and due date.
UPDATE KreditTransakc SET Dolzi = @Dolzi, Pobaruva = @Pobaruva, Kurs = @Kurs, Datum_Dosp = @Datum_Dosp
WHERE Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND Broj_kredit = CAST(@Broj_kredit AS INTEGER) AND Rbr_KreditTrans = CAST(@Rbr_KreditTrans AS INTEGER);
