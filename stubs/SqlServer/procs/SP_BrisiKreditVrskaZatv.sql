-- Stand-in for SQL Server: procedure SP_BrisiKreditVrskaZatv: drops a payment's links to the
-- instalments it closed, and what it paid of them.
UPDATE KreditTransakc SET Plateno_Dolzi = IFNULL(Plateno_Dolzi, 0) - IFNULL((SELECT SUM(v.Iznos) FROM KreditVrskaZatv v
    WHERE v.Sifra_Oe_1 = @Sifra_Oe_1 AND v.Broj_Kredit_1 = @Broj_Kredit_1 AND v.Rbr_KreditTrans_1 = @Rbr_KreditTrans_1
    AND v.Sifra_Oe_2 = KreditTransakc.Sifra_oe AND v.Broj_Kredit_2 = KreditTransakc.Broj_kredit AND v.Rbr_KreditTrans_2 = KreditTransakc.Rbr_KreditTrans), 0);
DELETE FROM KreditVrskaZatv WHERE Sifra_Oe_1 = @Sifra_Oe_1 AND Broj_Kredit_1 = @Broj_Kredit_1 AND Rbr_KreditTrans_1 = @Rbr_KreditTrans_1;
