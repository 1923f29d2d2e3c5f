-- Stand-in for SQL Server: procedure SP_IzmeniGRegion (BazaGRegion, a-gregion): a region renamed.
UPDATE GRegion SET ImeRegion = @ImeRegion WHERE Sifra_Reg = rtrim(@Sifra_Reg);
