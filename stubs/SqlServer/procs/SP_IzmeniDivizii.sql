-- Stand-in for SQL Server: procedure SP_IzmeniDivizii: a changed division (the values of SP_ZacuvajDivizii).
UPDATE Divizii SET ImeDiv = @ImeDiv, Sif_Prik = @Sif_Prik, ImeStr = @ImeStr, Gr_Div = @Gr_Div, ImeGrDiv = @ImeGrDiv,
    KojaSmetka = @KojaSmetka, Sifra_PProces = @Sifra_PProces, Sifra_Art = @Sifra_Art, Sledna_Div = @Sledna_Div, Pol = @Pol, Denovi = @Denovi
WHERE Sifra_Div = @Sifra_Div;
