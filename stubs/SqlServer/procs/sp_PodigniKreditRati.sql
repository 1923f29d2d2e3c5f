-- Stand-in for SQL Server: procedure sp_PodigniKreditRati @Sifra_OE, @Broj_Kredit: a loan's
-- instalments with what is paid of each and what remains (a-pecdok_kredit, the schedule print).
SELECT t.Rbr_KreditTrans, date(t.Datum_Dosp) AS Datum_Dosp, t.Dolzi, IFNULL(t.Plateno_Dolzi, 0) AS Plateno,
    t.Dolzi - IFNULL(t.Plateno_Dolzi, 0) AS Ostatok
FROM KreditTransakc t WHERE t.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND t.Broj_kredit = CAST(@Broj_Kredit AS INTEGER) AND t.Dolzi <> 0
ORDER BY t.Rbr_KreditTrans;
