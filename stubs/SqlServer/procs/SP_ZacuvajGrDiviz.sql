-- Stand-in for SQL Server: procedure SP_ZacuvajGrDiviz, a new group of divisions (a-maskgrdiviz, BazaGrDiviz).
INSERT INTO GrDiviz (Gr_Div, ImeGrDiv) VALUES (rtrim(@Gr_Div), @ImeGrDiv);
