-- Stand-in for SQL Server: procedure sp_PredloziBrMarkici @Sifra_OE, @Sifra_Div (MaskDokrStocar,
-- a-vnes-dokr-stocar: F12 on a line's ear tag in a document taking animals out or moving them):
-- the ear tags the unit still has in the division (animals in less out, DokrStocar), with the
-- division's name and the head count.
SELECT s.BrMarkica, s.Sifra_Div, v.ImeDiv, SUM(CASE WHEN s.VlIzl = 'I' THEN -s.Broj ELSE s.Broj END) AS Broj
FROM DokrStocar s JOIN Dokr d ON d.DokrID = s.DokrID LEFT JOIN Divizii v ON v.Sifra_Div = s.Sifra_Div
WHERE d.Sifra_oe = @Sifra_OE AND s.Sifra_Div = @Sifra_Div
GROUP BY s.BrMarkica, s.Sifra_Div, v.ImeDiv
HAVING SUM(CASE WHEN s.VlIzl = 'I' THEN -s.Broj ELSE s.Broj END) > 0
ORDER BY s.BrMarkica;
