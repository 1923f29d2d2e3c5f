-- Stand-in for SQL Server: procedure SP_ImaCenZaKom, how many prices a client's price list holds
-- (UnvKomObj.CenKolkuZaKom: a document looks up the client's prices when there are any).
SELECT COUNT(*) AS KolkuCeni FROM Cenovnik WHERE Sifra_Kup = @Sifra_Kup;
