-- Stand-in for SQL Server: procedure sp_PodigniKlistaD: an interest list's header by number (a-klistad).
SELECT Broj, Sifra_Kup, Opis, Datum_Kli FROM KListaD WHERE Broj = @Broj;
