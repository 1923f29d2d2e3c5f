-- Stand-in for SQL Server: procedure sp_SpecCenDogSta, the analysis of the contract price lists
-- (a-preg_cenpokomint_dog): each article of the contracts of the filters with its agreed price
-- and quantity, and the quantity the client got of it on outgoing documents (Stavr) in the
-- turnover period, or else in the contract's period.
SELECT d.DogBr, d.Sifra_Kup, k.ImeKup, d.TipKup, d.Tip_Cenovnik, d.PocDatum, d.KrajDatum, d.Aktiven,
       s.Rbr, s.Sifra_Art, a.ImeArt, a.EdMera, s.Cena, s.Uces, s.Kolic_Dog, s.AktivenSta, s.Opis_Cena,
       (SELECT COALESCE(SUM(r.Kolic), 0) FROM Stavr r WHERE r.VlIzl = 'I' AND r.Sifra_Kup = d.Sifra_Kup AND r.Sifra_Art = s.Sifra_Art
           AND date(r.Datum_Dok) >= date(COALESCE(@Datum_Promet_Od, d.PocDatum))
           AND date(r.Datum_Dok) <= date(COALESCE(@Datum_Promet_Do, d.KrajDatum))) AS Realizirano
FROM CenDog d JOIN CenDogSta s ON s.Sifra_Kup = d.Sifra_Kup AND s.TipKup = d.TipKup AND s.DogBr = d.DogBr
LEFT JOIN Komint k ON k.Sifra_Kup = d.Sifra_Kup LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art
LEFT JOIN Podgrupi p ON p.Sifra_Podg = a.Sifra_Podg
WHERE (@DatumOd IS NULL OR date(d.KrajDatum) >= date(@DatumOd)) AND (@DatumDo IS NULL OR date(d.PocDatum) <= date(@DatumDo))
  AND (@Sifra_Kup IS NULL OR d.Sifra_Kup = @Sifra_Kup) AND (@TipKup IS NULL OR d.TipKup = @TipKup)
  AND (@TipCenovnik IS NULL OR d.Tip_Cenovnik = @TipCenovnik) AND (@Aktiven IS NULL OR d.Aktiven = @Aktiven)
  AND (@DogBr IS NULL OR d.DogBr = @DogBr) AND (@Sifra_Pat IS NULL OR d.Sifra_Pat = @Sifra_Pat)
  AND (@Sifra_Art_Od IS NULL OR s.Sifra_Art >= @Sifra_Art_Od) AND (@Sifra_Art_Do IS NULL OR s.Sifra_Art <= @Sifra_Art_Do)
  AND (@Sifra_Gr IS NULL OR p.Sifra_Gr = @Sifra_Gr) AND (@Sifra_Podg IS NULL OR a.Sifra_Podg = @Sifra_Podg)
  AND (@AktivenSta IS NULL OR s.AktivenSta = @AktivenSta)
ORDER BY d.Sifra_Kup, d.TipKup, d.DogBr, s.Rbr;
