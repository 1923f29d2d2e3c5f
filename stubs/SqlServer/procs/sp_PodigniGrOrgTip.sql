-- Stand-in for SQL Server: procedure sp_PodigniGrOrgTip @Sifra_GrKor (a-privorgtip): a role's rights
-- per org unit, document type and journal type (PrivOrgTip; one code per row, the others NULL).
SELECT Sifra_Oe, Sifra_Dok, Sifra_Nal, Sifra_prim AS Sifra_Prim, Gener_Moze, Vnes AS vnes, Izmena AS izmena,
       Brisenje AS brisenje, Pregled AS pregled
FROM PrivOrgTip WHERE Sifra_GrKor = @Sifra_GrKor ORDER BY rowid;
