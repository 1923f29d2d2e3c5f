-- Stand-in for SQL Server: procedure sp_IzmeniKListaD: changes an interest list's header (a-klistad).
UPDATE KListaD SET Sifra_Kup = @Sifra_Kup, Opis = @Opis, Datum_Kli = @Datum_Kli WHERE Broj = @Broj;
