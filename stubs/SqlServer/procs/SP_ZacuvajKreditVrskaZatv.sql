-- Stand-in for SQL Server: procedure SP_ZacuvajKreditVrskaZatv: a payment closes an instalment
-- (BazaKreditTrans); the instalment's paid amount grows by it.
INSERT INTO KreditVrskaZatv VALUES (@Sifra_Oe_1, @Broj_Kredit_1, @Rbr_KreditTrans_1, @Sifra_Oe_2, @Broj_Kredit_2, @Rbr_KreditTrans_2, @Iznos, @Datum_Zatv);
UPDATE KreditTransakc SET Plateno_Dolzi = IFNULL(Plateno_Dolzi, 0) + @Iznos
WHERE Sifra_oe = @Sifra_Oe_2 AND Broj_kredit = @Broj_Kredit_2 AND Rbr_KreditTrans = @Rbr_KreditTrans_2;
