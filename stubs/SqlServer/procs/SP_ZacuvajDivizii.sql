-- Stand-in for SQL Server: procedure SP_ZacuvajDivizii (BazaDivizii.ParamOpst): a new division.
INSERT INTO Divizii (Sifra_Div, ImeDiv, Sif_Prik, ImeStr, Gr_Div, ImeGrDiv, KojaSmetka, Sifra_PProces, Sifra_Art, Sledna_Div, Pol, Denovi)
VALUES (@Sifra_Div, @ImeDiv, @Sif_Prik, @ImeStr, @Gr_Div, @ImeGrDiv, @KojaSmetka, @Sifra_PProces, @Sifra_Art, @Sledna_Div, @Pol, @Denovi);
