-- Stand-in for SQL Server: procedure SP_IzmeniVelicina @Sifra_Velic, @ImeVelic, @SkrImeVelic,
-- @OpcStandard (BazaVelicina.ParamIzm, a-velicini-t): the size of that code changed.
UPDATE Velicina SET ImeVelic = @ImeVelic, SkrImeVelic = @SkrImeVelic, OpcStandard = @OpcStandard WHERE Sifra_Velic = @Sifra_Velic;
