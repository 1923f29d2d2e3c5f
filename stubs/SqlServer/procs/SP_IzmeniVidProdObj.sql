-- Stand-in for SQL Server: procedure SP_IzmeniVidProdObj (BazaVidProdObj, a-vidprodobj): a kind of point
-- of sale changed.
UPDATE VidProdObj SET Ime_VPJ = @Ime_VPJ, Alt_Ime_VPJ = @Alt_Ime_VPJ WHERE Sifra_VPJ = rtrim(@Sifra_VPJ);
