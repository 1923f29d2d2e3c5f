-- Stand-in for SQL Server: procedure sp_PodigniOrgEd (MaskTipPerCenovnik.Predlozi, a-tippercen's
-- "Site OE (F4)"): every organisational unit of OrgEd with its name, by code.
SELECT Sifra_OE AS Sifra_Oe, ImeOrg FROM OrgEd ORDER BY Sifra_OE;
