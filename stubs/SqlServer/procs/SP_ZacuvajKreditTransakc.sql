-- Stand-in for SQL Server: procedure SP_ZacuvajKreditTransakc: one instalment of a loan (a-kredit), nothing of it paid yet.
INSERT INTO KreditTransakc (Sifra_oe, Broj_kredit, Rbr_KreditTrans, Dolzi, Pobaruva, Kurs, Datum_Dosp, Plateno_Dolzi, Plateno_Pobaruva)
VALUES (CAST(@Sifra_oe AS INTEGER), CAST(@Broj_kredit AS INTEGER), @Rbr_KreditTrans, @Dolzi, @Pobaruva, @Kurs, @Datum_Dosp, 0, 0);
