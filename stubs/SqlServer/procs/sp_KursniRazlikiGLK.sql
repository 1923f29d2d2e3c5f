-- Stand-in for SQL Server: procedure sp_KursniRazlikiGLK, the exchange differences of the ledger's
-- own postings in currency @valuta up to @Datum_Do (ObrKursniRazl with "samo sint", a-kursnirazl):
-- per journal, unit and account (within @Sifra_OE and @Kto when given) the balance of the postings
-- that carry an amount in the currency, at the middle rate of the exchange list on @Datum_Do, less
-- their balance in denars as posted: a rise goes to Dolzi, a fall to Pobaruva. The difference rows
-- the screen posts (the currency's code, no amount in it) are not counted, so a run posted twice
-- gives the same rows.
SELECT r.Sifra_Nal, r.Broj_Nal, r.Sifra_OE, r.Kto_Anal, n.Datum_Nal, r.KojaVal,
       CASE WHEN r.Razl > 0 THEN r.Razl ELSE 0 END AS Dolzi, CASE WHEN r.Razl < 0 THEN -r.Razl ELSE 0 END AS Pobaruva
FROM (SELECT Sifra_Nal, Broj_Nal, Sifra_OE, Kto_Anal, KojaVal,
             ROUND(SUM(Dev_Dolzi - Dev_Pobaruva) * IFNULL((SELECT k.KursSreden FROM KrsVaznost k WHERE k.SImeVal = CAST(@valuta AS INTEGER)
                   AND k.Datum < date(@Datum_Do, '+1 day') ORDER BY k.Datum DESC LIMIT 1), 0) - SUM(Dolzi - Pobaruva), 2) AS Razl
      FROM GStav
      WHERE KojaVal = @valuta AND (Dev_Dolzi <> 0 OR Dev_Pobaruva <> 0) AND Datum_Nal < date(@Datum_Do, '+1 day')
        AND (@Sifra_OE IS NULL OR Sifra_OE = @Sifra_OE) AND (@Kto IS NULL OR Kto_Anal = @Kto)
      GROUP BY Sifra_Nal, Broj_Nal, Sifra_OE, Kto_Anal, KojaVal) r
JOIN Nalozi n ON n.Sifra_Nal = r.Sifra_Nal AND n.Broj_Nal = r.Broj_Nal
WHERE r.Razl <> 0
ORDER BY r.Sifra_Nal, r.Broj_Nal, r.Sifra_OE, r.Kto_Anal;
