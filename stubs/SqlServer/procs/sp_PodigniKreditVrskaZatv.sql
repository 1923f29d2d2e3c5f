-- Stand-in for SQL Server: procedure sp_PodigniKreditVrskaZatv: the instalments a loan payment
-- closes (BazaTenok.PodigniKreditVrskaZatv reads side 2, its number as Rbr_KreditTrans2).
SELECT Sifra_Oe_2, Broj_Kredit_2, Rbr_KreditTrans_2 AS Rbr_KreditTrans2, Iznos, Datum_Zatv FROM KreditVrskaZatv
WHERE Sifra_Oe_1 = @Sifra_Oe_1 AND Broj_Kredit_1 = @Broj_Kredit_1 AND Rbr_KreditTrans_1 = @Rbr_KreditTrans_1;
