-- Stand-in for SQL Server: procedure SP_ZacuvajVidProdObj (BazaVidProdObj, a-vidprodobj): a new kind of
-- point of sale with its other-language name.
INSERT INTO VidProdObj (Sifra_VPJ, Ime_VPJ, Alt_Ime_VPJ) VALUES (rtrim(@Sifra_VPJ), @Ime_VPJ, @Alt_Ime_VPJ);
