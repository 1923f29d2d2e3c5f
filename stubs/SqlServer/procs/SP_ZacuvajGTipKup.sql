-- Stand-in for SQL Server: procedure SP_ZacuvajGTipKup (BazaGTipKup, a-gtipkup): a new client-type group.
INSERT INTO Gtipkup (TipKup, ImeTipKup) VALUES (rtrim(@TipKup), @ImeTipKup);
