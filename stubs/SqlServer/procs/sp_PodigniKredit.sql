-- Stand-in for SQL Server: procedure sp_PodigniKredit: a loan by @Sifra_oe and @Broj_kredit (a-kredit, BazaKredit.Smesti: the loan, its holder's, status's and reminder's names; what was paid of its instalments).
SELECT k.*, c.ImeKor, s.ImeStatusKredit, t.ImeTipOpomena,
    (SELECT IFNULL(SUM(Plateno_Dolzi), 0) FROM KreditTransakc r WHERE r.Sifra_oe = k.Sifra_oe AND r.Broj_kredit = k.Broj_kredit) AS PlatenoRati
FROM Kredit k LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor
    LEFT JOIN KreditStatus s ON s.Status_Kredit = k.Status_kredit LEFT JOIN KreditTipOpomena t ON t.Tip_Opomena = k.Tip_posl_Opomena
WHERE k.Sifra_oe = CAST(@Sifra_oe AS INTEGER) AND k.Broj_kredit = CAST(@Broj_kredit AS INTEGER);
