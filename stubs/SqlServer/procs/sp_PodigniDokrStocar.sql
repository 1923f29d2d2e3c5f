-- Stand-in for SQL Server: procedure sp_PodigniDokrStocar, the animal lines of a livestock document
-- with the breed's name (BazaDokrStocar.PodigniDokrStocar).
SELECT d.DokrID, d.Tip, d.VlIzl, d.Sifra_TrosM, d.Sifra_Div, d.Rbr, d.BrMarkica, d.Broj, d.Tezina, d.Cena,
       d.Sif_Rasa, r.ImeRasa, d.BrMarkicaMajka, d.BrMarkicaTatko, d.Datum
FROM DokrStocar d LEFT JOIN Rasa r ON r.Sif_Rasa = d.Sif_Rasa
WHERE d.DokrID = @DokrID
ORDER BY d.Rbr;
