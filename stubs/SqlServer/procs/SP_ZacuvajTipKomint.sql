-- Stand-in for SQL Server: procedure SP_ZacuvajTipKomint (BazaTipKomint, a-kanalprod): a new sales
-- channel (client type) with its other-language name.
INSERT INTO TipKomint (Sifra_Tip, ImeTip, Alt_ImeTip) VALUES (rtrim(@Sifra_Tip), @ImeTip, @Alt_ImeTip);
