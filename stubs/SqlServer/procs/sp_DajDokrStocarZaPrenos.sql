-- Stand-in for SQL Server: procedure sp_DajDokrStocarZaPrenos @Sifra_TrosM, @Sifra_Div, @Sifra_OE, @Datum
-- (MaskDokrStocar, a-vnes-dokr-stocar: F7 or "predlozi prenos" on a document of type K, moving
-- animals): the ear tags the unit's farm still has in the division on the day (animals in less
-- out, DokrStocar, documents up to @Datum), with the head count and the price they last came in at.
SELECT s.BrMarkica, SUM(CASE WHEN s.VlIzl = 'I' THEN -s.Broj ELSE s.Broj END) AS Broj,
    (SELECT v.Cena FROM DokrStocar v JOIN Dokr e ON e.DokrID = v.DokrID
     WHERE e.Sifra_oe = @Sifra_OE AND v.BrMarkica = s.BrMarkica AND v.VlIzl = 'V'
     ORDER BY e.Datum_dok DESC, v.DokrID DESC LIMIT 1) AS Cena
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID
WHERE d.Sifra_oe = CAST(@Sifra_OE AS INTEGER) AND s.Sifra_TrosM = @Sifra_TrosM AND s.Sifra_Div = @Sifra_Div
  AND date(d.Datum_dok) <= date(@Datum)
GROUP BY s.BrMarkica
HAVING SUM(CASE WHEN s.VlIzl = 'I' THEN -s.Broj ELSE s.Broj END) > 0
ORDER BY s.BrMarkica;
