-- Stand-in for SQL Server: procedure sp_PecSpecCenDog, the printed contract price list
-- (a-pec_cenpokomint_dog): the contract's header with each of its articles.
SELECT d.DogBr, d.Sifra_Kup, k.ImeKup, k.Adresa, k.SMesto, k.Danocen, d.TipKup, d.Tip_Cenovnik, d.PocDatum, d.KrajDatum,
       d.Rok_Dosp, d.Aktiven, d.NaslovDok, d.OpisDog, d.IznosDog, s.Rbr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Cena, s.DanCena,
       s.Uces, s.Kolic_Dog, s.AktivenSta, s.Opis_Cena, COALESCE(t.ProcOsn, 0) AS ProcOsn
FROM CenDog d JOIN CenDogSta s ON s.Sifra_Kup = d.Sifra_Kup AND s.TipKup = d.TipKup AND s.DogBr = d.DogBr
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@TipKup IS NULL OR d.TipKup = @TipKup)
  AND (@DogBr IS NULL OR d.DogBr = @DogBr)
ORDER BY d.Sifra_Kup, d.DogBr, s.Rbr;
