-- Stand-in for SQL Server: procedure sp_Pregled_GrDiv (a-maskgrdiviz, MaskGrDiviz's Pregled button,
-- IzvMatic.PregGrDiviz): the groups of divisions (GrDiviz), the group @Gr_Div or all, each with the
-- divisions (Divizii) that belong to it.
SELECT g.Gr_Div, g.ImeGrDiv, d.Sifra_Div, d.ImeDiv
FROM GrDiviz g
LEFT JOIN Divizii d ON d.Gr_Div = g.Gr_Div
WHERE @Gr_Div IS NULL OR g.Gr_Div = rtrim(@Gr_Div)
ORDER BY g.Gr_Div, d.Sifra_Div;
