-- Stand-in for SQL Server: procedure sp_ZacuvajFiStavki (a-fitab): one row of a financial table: its text,
-- unit or group of units, where its amount comes from (K accounts, Z a sum of rows, ...), sign and code.
INSERT INTO FiStavki (FiID, RbrFi, Opis, Sifra_OE, Sifra_GrOrg, OdKade, Znak, Sifra)
VALUES (@FiID, @RbrFi, @Opis, CAST(@Sifra_OE AS INTEGER), @Sifra_GrOrg, @OdKade, @Znak, @Sifra);
