-- Stand-in for SQL Server: procedure sp_BrojOtvFakZaKup @Sifra_Kup, @Broj_Fakt OUTPUT (UnvFin.BrOtvFakKup;
-- a-matdok and the register with Konfig prik_saldo_vednas K and a limit of 1 to 100 on the client):
-- how many of the client's invoices (debit documents, KomintDok) are not paid in full.
SELECT COUNT(*) AS Broj_Fakt FROM KomintDok
WHERE Sifra_Kup = @Sifra_Kup AND Dolzi > 0 AND Dolzi - Plateno_Dolzi > 0;
