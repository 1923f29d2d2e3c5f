-- Stand-in for SQL Server: procedure sp_SrvKom_Daj_Cena @Sifra_Oe, @Sifra_Dok, @Sifra_Prim,
-- @Datum_Dok, @Rok, @Sifra_Art, @Sifra_Kup, @ZaKolic, @CenaVrati OUTPUT (UnvRabat.Daj_SrvKom_Cena;
-- a-matdok saving an outgoing document with Konfig kolicuslceni D, an article of quantity prices
-- whose quantity price does not apply, e.g. a payment term over kolicuslcenirok days): the
-- ordinary price of the article for the client, the client's active price list (Cenovnik) before
-- the article's wholesale price (KatArt.DogCena).
SELECT COALESCE((SELECT Cena FROM Cenovnik WHERE Sifra_Kup = @Sifra_Kup AND Sifra_Art = @Sifra_Art AND Aktiven = 'D' AND Cena > 0 LIMIT 1),
                (SELECT DogCena FROM KatArt WHERE Sifra_Art = @Sifra_Art), 0) AS CenaVrati;
