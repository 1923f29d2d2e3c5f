-- Stand-in for SQL Server: procedure sp_PodigniLayOutElem @Sifra_LayOut (@Greska OUTPUT)
-- (BazaLayOutElem.ParamPodigni, PodigniDodatno): the layout's units with their names in their
-- order; no row when the layout holds none. @Greska 0.
SELECT 0 AS Greska;
SELECT e.Sifra_LayOut, e.Sifra_LayOutUnit, u.Ime_LayoutUnit AS Ime_LayOutUnit, e.rbr_LayOutUnit
FROM LayOutElem e LEFT JOIN LayOutUnit u ON u.Sifra_LayOutUnit = e.Sifra_LayOutUnit
WHERE e.Sifra_LayOut = @Sifra_LayOut ORDER BY e.rbr_LayOutUnit;
