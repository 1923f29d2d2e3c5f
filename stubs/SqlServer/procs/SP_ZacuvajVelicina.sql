-- Stand-in for SQL Server: procedure SP_ZacuvajVelicina @Sifra_Velic, @ImeVelic, @SkrImeVelic,
-- @OpcStandard (BazaVelicina.ParamNov, a-velicini-t): a new size.
INSERT INTO Velicina (Sifra_Velic, ImeVelic, SkrImeVelic, OpcStandard) VALUES (@Sifra_Velic, @ImeVelic, @SkrImeVelic, @OpcStandard);
