-- Stand-in for SQL Server: procedure sp_PodigniTipPerCenVaziZa, the units of a type of periodic
-- price list with their names and the group of units (BazaTipPerCenovnik.PodigniDodatno).
SELECT v.Sifra_OE, o.ImeOrg, v.Sif_GrOrg FROM TipPerCenVaziZa v LEFT JOIN OrgEd o ON o.Sifra_OE = v.Sifra_OE
WHERE v.Sifra_TipC = rtrim(@Sifra_tipC) ORDER BY v.Sifra_OE;
