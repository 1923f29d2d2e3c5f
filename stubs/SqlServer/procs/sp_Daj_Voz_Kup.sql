-- Stand-in for SQL Server: procedure sp_Daj_Voz_Kup @Sifra_Kup (SrvAvto; a-servis_rn_priem with Konfig
-- autoauto D lists a client's vehicles to choose from, IzvPreglAuto, layout sp_Daj_Voz_Kup.xml): the
-- client's vehicles (Vozila) with their article names, registration, chassis and engine numbers.
SELECT v.Sifra_Art, COALESCE(k.ImeArt, '') AS ImeArt, COALESCE(v.Registracija, '') AS Registracija,
       COALESCE(v.BrSasija, '') AS BrSasija, COALESCE(v.BrMotor, '') AS BrMotor, v.GodProiz
FROM Vozila v LEFT JOIN KatArt k ON k.Sifra_Art = v.Sifra_Art
WHERE v.Sifra_Kup = @Sifra_Kup
ORDER BY v.Sifra_Art;
