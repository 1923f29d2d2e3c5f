-- Stand-in for SQL Server: procedure sp_KorPrivKoncept @Sifra_Kor: the user's privilege concept
-- (BazaPrivKoncept.PrivKonceptZaKor reads the first row; none keeps the program's defaults).
SELECT * FROM PrivKoncept WHERE Sifra_Kor = @Sifra_Kor;
