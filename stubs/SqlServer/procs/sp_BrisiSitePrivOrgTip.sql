-- Stand-in for SQL Server: procedure sp_BrisiSitePrivOrgTip @Sifra_GrKor: removes a role's rights
-- per org unit, document type and journal type.
DELETE FROM PrivOrgTip WHERE Sifra_GrKor = @Sifra_GrKor;
