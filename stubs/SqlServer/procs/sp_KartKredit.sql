-- Stand-in for SQL Server: procedure sp_KartKredit (a-kartkredit, IzvEdnost.PreglKartKredit): a
-- loan's card, its instalments (Dolzi) and payments (Pobaruva) by date with the running balance;
-- @Prik R instalments only, U payments only.
SELECT t.Sifra_oe, t.Broj_kredit, k.Sifra_Kor, c.ImeKor, t.Rbr_KreditTrans, date(t.Datum_Dosp) AS Datum, t.Dolzi, t.Pobaruva,
    (SELECT SUM(x.Dolzi - x.Pobaruva) FROM KreditTransakc x WHERE x.Sifra_oe = t.Sifra_oe AND x.Broj_kredit = t.Broj_kredit
        AND (date(x.Datum_Dosp) < date(t.Datum_Dosp) OR (date(x.Datum_Dosp) = date(t.Datum_Dosp) AND x.Rbr_KreditTrans <= t.Rbr_KreditTrans))
        AND (@Prik IS NULL OR (@Prik = 'R' AND x.Dolzi <> 0) OR (@Prik = 'U' AND x.Pobaruva <> 0))) AS Saldo
FROM KreditTransakc t JOIN Kredit k ON k.Sifra_oe = t.Sifra_oe AND k.Broj_kredit = t.Broj_kredit
    LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor
WHERE (@Sifra_Oe IS NULL OR t.Sifra_oe = @Sifra_Oe) AND (@Sifra_Kor IS NULL OR k.Sifra_Kor = @Sifra_Kor)
    AND (@BrKredit IS NULL OR t.Broj_kredit = @BrKredit)
    AND (@DatumOd IS NULL OR date(t.Datum_Dosp) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(t.Datum_Dosp) <= date(@DatumDo))
    AND (@Prik IS NULL OR (@Prik = 'R' AND t.Dolzi <> 0) OR (@Prik = 'U' AND t.Pobaruva <> 0))
ORDER BY t.Sifra_oe, t.Broj_kredit, date(t.Datum_Dosp), t.Rbr_KreditTrans;
