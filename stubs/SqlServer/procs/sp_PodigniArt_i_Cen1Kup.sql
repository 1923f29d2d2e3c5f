-- Stand-in for SQL Server: procedure sp_PodigniArt_i_Cen1Kup @Sifra_Art, @Sifra_Kup (BazaCenGrOrg,
-- a-CenGrOrg with Konfig DrBazaSifKup set, the second purchase price m-nabceni2): the article's record
-- (as sp_PodigniMatic 'KatArt') with NabavnaDrBaza, the price at which client @Sifra_Kup gets it by its
-- contract price list in force today (CenDog, CenDogSta; the first by priority), 0 without one.
SELECT k.*, COALESCE((SELECT s.Cena FROM CenDogSta s JOIN CenDog d ON d.Sifra_Kup = s.Sifra_Kup AND d.TipKup = s.TipKup AND d.DogBr = s.DogBr
        WHERE s.Sifra_Kup = rtrim(@Sifra_Kup) AND s.Sifra_Art = k.Sifra_Art AND COALESCE(d.Aktiven, 'D') <> 'N' AND COALESCE(s.AktivenSta, 'D') <> 'N'
          AND (d.PocDatum IS NULL OR date(d.PocDatum) <= date('now')) AND (d.KrajDatum IS NULL OR date(d.KrajDatum) >= date('now'))
        ORDER BY d.Prioritet, d.PocDatum DESC LIMIT 1), 0) AS NabavnaDrBaza
FROM Matic_KatArt k WHERE k.Kluc = rtrim(@Sifra_Art);
