-- Stand-in for SQL Server: procedure SP_IzmeniGTipKup (BazaGTipKup, a-gtipkup): a client-type group renamed.
UPDATE Gtipkup SET ImeTipKup = @ImeTipKup WHERE TipKup = rtrim(@TipKup);
