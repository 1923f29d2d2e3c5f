-- Stand-in for SQL Server: procedure sp_PodigniDokumentiSkrSoID @DokrID (the document picked from
-- sp_PreglDokKratok's list on a-devfri): the unit, type and number of the document of that ID.
SELECT Sifra_oe AS Sifra_OE, Sifra_dok AS Sifra_Dok, Broj_dok AS Broj_Dok FROM Dokr WHERE DokrID = @DokrID;
