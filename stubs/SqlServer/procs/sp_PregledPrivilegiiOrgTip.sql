-- Stand-in for SQL Server: procedure sp_PregledPrivilegiiOrgTip (a-privorgtip, the Pregled button:
-- IzvEdnost.PregledPrivilOrgTip): every right of a user group on a unit's document, receiver or
-- journal type (PrivOrgTip), with the unit's and the document type's names.
SELECT p.Sifra_GrKor, p.Sifra_Oe, o.ImeOrg, p.Sifra_Dok, t.ImeDok, p.Sifra_prim, p.Sifra_Nal,
       p.Gener_Moze, p.Vnes, p.Izmena, p.Brisenje, p.Pregled
FROM PrivOrgTip p LEFT JOIN OrgEd o ON o.Sifra_OE = p.Sifra_Oe LEFT JOIN TipDok t ON t.Sifra_dok = p.Sifra_Dok
ORDER BY p.Sifra_GrKor, p.Sifra_Oe, p.Sifra_Dok;
