-- Stand-in for SQL Server: procedure sp_KorOrgTip @Sifra_Kor: the user's rights per org unit,
-- document type and journal type (Korisnik.ZemiDozvOrgTipOdBaza), the rows of PrivOrgTip for the
-- database roles the user is in (Kor_Grupa). None: no unit or type is restricted.
SELECT p.* FROM PrivOrgTip p JOIN Kor_Grupa g ON g.Name = p.Sifra_GrKor WHERE g.Sifra_Kor = @Sifra_Kor;
