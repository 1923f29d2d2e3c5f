-- Stand-in for SQL Server: procedure sp_KorVoGrupi (a-kor_po_grupi, report crPrGKor): the users of
-- each database role.
SELECT g.Name AS Grupa, k.Sifra_Kor, k.Ime_Kor FROM Kor_Grupa g JOIN Korisnici k ON k.Sifra_Kor = g.Sifra_Kor
ORDER BY g.Name, k.Ime_Kor;
