-- Stand-in for SQL Server: procedure sp_PodigniCenDogSta, a contract price list's articles with
-- their names, units and tax rates (the catalogue keeps no catalogue number: empty).
SELECT s.Rbr, s.Sifra_Art AS Sifra_art, a.ImeArt, a.EdMera, '' AS KatBr, s.Cena, s.DanCena, s.Uces, s.Kolic_Dog,
       s.AktivenSta, s.Opis_Cena, COALESCE(t.ProcOsn, 0) AS ProcOsn
FROM CenDogSta s LEFT JOIN KatArt a ON a.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = a.Sifra_Tar
WHERE s.Sifra_Kup = @Sifra_Kup AND s.TipKup = @TipKup AND s.DogBr = @DogBr ORDER BY s.Rbr;
