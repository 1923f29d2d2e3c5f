-- Stand-in for SQL Server: procedure SP_IzmeniGrDiviz, a group of divisions renamed (a-maskgrdiviz, BazaGrDiviz).
UPDATE GrDiviz SET ImeGrDiv = @ImeGrDiv WHERE Gr_Div = rtrim(@Gr_Div);
