-- Stand-in for SQL Server: procedure sp_PregledKrediti_Opomena @Sifra_Oe, @Broj_Kredit,
-- @DatumPresmetka: a loan's instalments due by the date and not paid, with the days they are late
-- (a-pecdok_kredit, the reminder).
SELECT k.Sifra_oe, k.Broj_kredit, k.Sifra_Kor, c.ImeKor, c.Adresa, c.SMesto, t.Rbr_KreditTrans, date(t.Datum_Dosp) AS Datum_Dosp,
    t.Dolzi - IFNULL(t.Plateno_Dolzi, 0) AS Dolg,
    CAST(julianday(date(@DatumPresmetka)) - julianday(date(t.Datum_Dosp)) AS INTEGER) AS DenoviDocnenje
FROM Kredit k JOIN KreditTransakc t ON t.Sifra_oe = k.Sifra_oe AND t.Broj_kredit = k.Broj_kredit
    LEFT JOIN KartKor c ON c.Sifra_Kor = k.Sifra_Kor
WHERE (@Sifra_Oe IS NULL OR k.Sifra_oe = @Sifra_Oe) AND (@Broj_Kredit IS NULL OR k.Broj_kredit = @Broj_Kredit)
    AND t.Dolzi - IFNULL(t.Plateno_Dolzi, 0) > 0 AND date(t.Datum_Dosp) <= date(@DatumPresmetka)
ORDER BY k.Sifra_oe, k.Broj_kredit, t.Rbr_KreditTrans;
