-- Stand-in for SQL Server: procedure sp_PecatiIzjava_Ser @Sifra_Art, @KontrSer (IzvMater.PecatiIzjava
-- with a serial number: a-analvoz's row choice "the statement of conformity" with Konfig
-- MatDokSoSerBr D): the statement of conformity of vehicle @Sifra_Art with chassis number @KontrSer,
-- its article (KatArt) and vehicle data (Vozila), the confirmation and warranty numbers kept for that
-- article and chassis (PotvrdaArtSer), else the vehicle's confirmation of conformity.
SELECT a.Sifra_Art, a.ImeArt, a.EdMera, v.KomOznaka, v.VarijIzvedba, v.Kateg_ESE, v.Kateg_MKS, @KontrSer AS KontrSer,
    v.BrSasija, v.BrMotor, v.GodProiz, v.GodModel, v.SilaMotor, v.KubiciMotor, v.Nosivost, v.MasaKgr, v.Dolzina, v.Sirina,
    v.Visina, v.MestaSedenje, v.MestaStoenje, v.MaxBrzina, v.Registracija, v.TehnOznaka, v.OznakaOdobr, v.TipMotor, v.CO2,
    COALESCE(p.PotvrdaBr, v.PotvrdaSoobr, '') AS PotvrdaBr, IFNULL(p.GarancBr, '') AS GarancBr
FROM KatArt a JOIN Vozila v ON v.Sifra_Art = a.Sifra_Art
LEFT JOIN PotvrdaArtSer p ON p.Sifra_Art = a.Sifra_Art AND p.KontrSer = @KontrSer
WHERE a.Sifra_Art = @Sifra_Art;
