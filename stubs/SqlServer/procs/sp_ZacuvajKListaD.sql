-- Stand-in for SQL Server: procedure sp_ZacuvajKListaD: a new interest list (a-klistad): number,
-- client, description and date.
INSERT INTO KListaD (Broj, Sifra_Kup, Opis, Datum_Kli) VALUES (@Broj, @Sifra_Kup, @Opis, @Datum_Kli);
