-- Stand-in for SQL Server: procedure SP_Daj_Dog_Kup @Tip_Cenovnik, @Sifra_Kup, @Datum (BazaCenovnikDog.
-- ZemiCenDogZaEdenKom: a-matdok's list of contracts with Konfig cendog D, and the reverses of
-- ObrUprReversi): the client's active contract price lists of that direction (I sales, V purchases)
-- in force on the date (CenDog), by priority.
SELECT DogBr, PocDatum FROM CenDog
WHERE Sifra_Kup = rtrim(@Sifra_Kup) AND COALESCE(Tip_Cenovnik, '') = COALESCE(@Tip_Cenovnik, '') AND COALESCE(Aktiven, 'D') <> 'N'
  AND (PocDatum IS NULL OR date(PocDatum) <= date(@Datum)) AND (KrajDatum IS NULL OR date(KrajDatum) >= date(@Datum))
ORDER BY Prioritet, PocDatum;
