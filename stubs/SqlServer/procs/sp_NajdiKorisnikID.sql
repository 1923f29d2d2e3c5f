-- Stand-in for SQL Server: procedure sp_NajdiKorisnikID @ImeNaKorisnik, @IDKorisnik OUTPUT.
-- The user code of a login name.
SELECT Sifra_Kor AS IDKorisnik FROM Korisnici WHERE Ime_Kor = @ImeNaKorisnik;
