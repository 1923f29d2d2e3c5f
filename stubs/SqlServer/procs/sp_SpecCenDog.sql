-- Stand-in for SQL Server: procedure sp_SpecCenDog, the specification of the contract price lists
-- (a-spec_cenpokomint_dog): each contract of the filters with its client or client type, period,
-- terms and number of articles; a contract counts for the period when it overlaps it.
SELECT d.DogBr, d.Sifra_Kup, k.ImeKup, d.TipKup, d.Tip_Cenovnik, d.PocDatum, d.KrajDatum, d.Rok_Dosp, d.Prioritet,
       d.Aktiven, d.NaslovDok, d.OpisDog, d.Sifra_Pat, d.IznosDog,
       (SELECT COUNT(*) FROM CenDogSta s WHERE s.Sifra_Kup = d.Sifra_Kup AND s.TipKup = d.TipKup AND s.DogBr = d.DogBr) AS BrArtikli
FROM CenDog d LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup
WHERE (@DatumOd IS NULL OR date(d.KrajDatum) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(d.PocDatum) <= date(@DatumDo))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@TipKup IS NULL OR d.TipKup = @TipKup)
  AND (@TipCenovnik IS NULL OR d.Tip_Cenovnik = @TipCenovnik) AND (@Aktiven IS NULL OR d.Aktiven = @Aktiven)
  AND (@DogBr IS NULL OR d.DogBr = @DogBr) AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
ORDER BY d.Sifra_Kup, d.TipKup, d.DogBr;
