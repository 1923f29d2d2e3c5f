-- Stand-in for SQL Server: procedure sp_PodigniKonfAzurTros (BazaKonfAzurTros.ParamPodigni,
-- PodigniDodatno): every rule with the names of its cost centre, partner, unit and document type.
SELECT k.Sifra_Pat, p.ImePat, k.Sifra_Oe, o.ImeOrg, k.Sifra_Dok, d.ImeDok, k.Sifra_TrosM, t.ImeTrosM
FROM KonfAzurTros k
LEFT JOIN Patnici p ON p.Sifra_Pat = k.Sifra_Pat
LEFT JOIN OrgEd o ON o.Sifra_OE = k.Sifra_Oe
LEFT JOIN TipDok d ON d.Sifra_dok = k.Sifra_Dok
LEFT JOIN TrosokMesto t ON t.Sifra_TrosM = k.Sifra_TrosM
ORDER BY k.Sifra_TrosM, k.Sifra_Pat, k.Sifra_Oe, k.Sifra_Dok;
