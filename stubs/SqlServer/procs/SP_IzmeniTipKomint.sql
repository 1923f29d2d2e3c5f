-- Stand-in for SQL Server: procedure SP_IzmeniTipKomint (BazaTipKomint, a-kanalprod): a sales channel
-- changed.
UPDATE TipKomint SET ImeTip = @ImeTip, Alt_ImeTip = @Alt_ImeTip WHERE Sifra_Tip = rtrim(@Sifra_Tip);
