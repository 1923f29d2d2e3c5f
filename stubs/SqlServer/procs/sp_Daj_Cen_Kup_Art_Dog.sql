-- Stand-in for SQL Server: procedure sp_Daj_Cen_Kup_Art_Dog @Sifra_Kup, @Sifra_Art, @DogBr, @ProvRealiz
-- and its outputs (BazaCenovnikDog.CenaTendDogNajdi: an item's price on a-matdok by the document's
-- contract, Konfig cendog D): the article's row of the client's contract (CenDogSta) with the contract's
-- dates and flag (CenDog), the article's tax rate (Tarifi), and with @ProvRealiz D the quantity already
-- sold on the client's documents of that contract (Dokr.DogBr, Stavr); Sifra_Art_Cen empty when the
-- contract has no price for the article.
SELECT s.Cena AS cena, COALESCE(s.Uces, 0) AS Uces, COALESCE(t.ProcOsn, 0) AS POsn, COALESCE(s.Kolic_Dog, 0) AS Kolic_Dog,
    CASE WHEN @ProvRealiz = 'D' THEN COALESCE((SELECT SUM(r.Kolic) FROM Stavr r JOIN Dokr d ON d.DokrID = r.DokrID
        WHERE d.Sifra_Kup = s.Sifra_Kup AND d.DogBr = s.DogBr AND r.Sifra_Art = s.Sifra_Art AND d.VlIzl = 'I'), 0) ELSE 0 END AS Realizirano,
    h.PocDatum AS PocDatum, h.KrajDatum AS KrajDatum, s.DanCena AS DanCena, h.Aktiven AS Aktiven, s.AktivenSta AS AktivenSta,
    s.Opis_Cena AS Opis_Cena, s.Sifra_Art AS Sifra_Art_Cen
FROM CenDogSta s JOIN CenDog h ON h.Sifra_Kup = s.Sifra_Kup AND h.TipKup = s.TipKup AND h.DogBr = s.DogBr
LEFT JOIN KatArt k ON k.Sifra_Art = s.Sifra_Art LEFT JOIN Tarifi t ON t.Sifra_Tar = k.Sifra_Tar
WHERE s.Sifra_Kup = rtrim(@Sifra_Kup) AND s.DogBr = @DogBr AND s.Sifra_Art = rtrim(@Sifra_Art)
ORDER BY s.Rbr LIMIT 1;
