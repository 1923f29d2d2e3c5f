-- Stand-in for SQL Server: procedure sp_list_vozila (a-vozila, the Pregled button: IzvEdnost.PregVozila):
-- every vehicle (Vozila, by its article) with the article's name and the vehicle's main data.
SELECT v.Sifra_Art, a.ImeArt, v.KomOznaka, v.VarijIzvedba, v.BrSasija, v.BrMotor, v.GodProiz, v.SilaMotor, v.KubiciMotor, v.Nosivost
FROM Vozila v LEFT JOIN KatArt a ON a.Sifra_Art = v.Sifra_Art
ORDER BY v.Sifra_Art;
