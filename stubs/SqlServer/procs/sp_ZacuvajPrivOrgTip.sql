-- Stand-in for SQL Server: procedure sp_ZacuvajPrivOrgTip: one right of a role for an org unit,
-- document type or journal type (sp_KorOrgTip gives it to the role's users).
INSERT INTO PrivOrgTip (Sifra_GrKor, Sifra_Oe, Sifra_Dok, Sifra_prim, Sifra_Nal, Gener_Moze, Vnes, Izmena, Brisenje, Pregled)
VALUES (@Sifra_GrKor, @Sifra_oe, @Sifra_dok, @Sifra_prim, @Sifra_nal, @Gener_moze, @Vnes, @Izmena, @Brisenje, @Pregled);
