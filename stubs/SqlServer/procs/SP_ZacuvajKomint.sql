-- Stand-in for SQL Server: procedure SP_ZacuvajKomint @Sifra_Kup, @ImeKup, @Adresa, ... (the
-- client's fields). Stores a new client.
INSERT INTO Komint (Sifra_Kup, ImeKup, Adresa, SMesto, Telefon, Danocen)
VALUES (@Sifra_Kup, @ImeKup, @Adresa, @SMesto, @Telefon, @Danocen);
