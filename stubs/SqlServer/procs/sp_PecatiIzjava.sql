-- Stand-in for SQL Server: procedure sp_PecatiIzjava @Sifra_Art (IzvMater.PecatiIzjava: a-vozila's
-- "confirm and print", a-analvoz's row choice "the statement of conformity"): the statement of
-- conformity of vehicle @Sifra_Art, its article (KatArt) with its vehicle data (Vozila), the
-- confirmation and warranty numbers kept for it without a chassis number (PotvrdaArtSer, KontrSer
-- ''), else the vehicle's confirmation of conformity (Vozila.PotvrdaSoobr).
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, v.KomOznaka, v.VarijIzvedba, v.Kateg_ESE, v.Kateg_MKS, v.BrSasija AS KontrSer,
    v.BrSasija, v.BrMotor, v.GodProiz, v.GodModel, v.SilaMotor, v.KubiciMotor, v.Nosivost, v.MasaKgr, v.Dolzina, v.Sirina,
    v.Visina, v.MestaSedenje, v.MestaStoenje, v.MaxBrzina, v.Registracija, v.TehnOznaka, v.OznakaOdobr, v.TipMotor, v.CO2,
    COALESCE(p.PotvrdaBr, v.PotvrdaSoobr, '') AS PotvrdaBr, IFNULL(p.GarancBr, '') AS GarancBr
FROM KatArt a JOIN Vozila v ON v.Sifra_Art = a.Sifra_Art
LEFT JOIN PotvrdaArtSer p ON p.Sifra_Art = a.Sifra_Art AND p.KontrSer = ''
WHERE a.Sifra_Art = @Sifra_Art;
