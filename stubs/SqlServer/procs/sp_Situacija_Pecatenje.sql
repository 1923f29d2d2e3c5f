-- Stand-in for SQL Server: procedure sp_Situacija_Pecatenje (a-pec-situacija, IzvMater.PecSituacija): the
-- positions of a project's situation (ProektSituacijaSta; @Broj_Proekt sent as a number, @Broj_Situacija
-- as text) with what the earlier situations billed, this one and the total so far, quantity and value
-- without VAT; @Kumul (D cumulative, N this one only, C both) picks the report's layout.
WITH Poz AS (
    SELECT s.Broj_Proekt, s.Pozicija, s.EdMera, s.Cena, s.POsn, MIN(s.RBr) AS RBr,
           SUM(CASE WHEN s.Broj_Situacija < CAST(@Broj_Situacija AS INTEGER) THEN s.Kolic ELSE 0 END) AS Kolic_Pret,
           SUM(CASE WHEN s.Broj_Situacija = CAST(@Broj_Situacija AS INTEGER) THEN s.Kolic ELSE 0 END) AS Kolic
    FROM ProektSituacijaSta s
    WHERE CAST(s.Broj_Proekt AS INTEGER) = CAST(@Broj_Proekt AS INTEGER) AND s.Broj_Situacija <= CAST(@Broj_Situacija AS INTEGER)
    GROUP BY s.Broj_Proekt, s.Pozicija, s.EdMera, s.Cena, s.POsn)
SELECT p.Broj_Proekt, p.ImeProekt, k.ImeKup, CAST(@Broj_Situacija AS INTEGER) AS Broj_Situacija, Poz.RBr, Poz.Pozicija, Poz.EdMera, Poz.Cena,
       Poz.Kolic_Pret, Poz.Kolic, Poz.Kolic_Pret + Poz.Kolic AS Kolic_Kumul,
       Poz.Kolic_Pret * Poz.Cena AS Iznos_Pret, Poz.Kolic * Poz.Cena AS Iznos, (Poz.Kolic_Pret + Poz.Kolic) * Poz.Cena AS Iznos_Kumul,
       Poz.POsn, @Kumul AS Kumul
FROM Poz
JOIN Proekt p ON p.Broj_Proekt = Poz.Broj_Proekt
LEFT JOIN Komint k ON k.Sifra_Kup = p.Sifra_Kup
ORDER BY Poz.RBr;
