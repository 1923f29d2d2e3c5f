-- Stand-in for SQL Server: procedure SP_ZacuvajDokrStocar, one animal line of a livestock document
-- (BazaDokrStocar.UnvZacuvajDokrStocar): ear tag, head count, weight and price, breed, parents'
-- tags and birth date, with the document's type, direction, cost centre and division.
INSERT INTO DokrStocar (DokrID, Tip, VlIzl, Sifra_TrosM, Sifra_Div, Rbr, BrMarkica, Broj, Tezina, Cena, Sif_Rasa, BrMarkicaMajka, BrMarkicaTatko, Datum)
VALUES (@DokrID, @Tip, @VlIzl, @Sifra_TrosM, @Sifra_Div, @Rbr, @BrMarkica, @Broj, @Tezina, @Cena, @Sif_Rasa, @BrMarkicaMajka, @BrMarkicaTatko, @Datum);
