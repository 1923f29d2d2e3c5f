-- Stand-in for SQL Server: procedure SP_ZacuvajGotSurOrg, one unit of materials of a selling unit
-- (a-gotovsurovorg, BazaGotSurOrg.DodatnoNov).
INSERT INTO GotovSurovOrg (Sifra_OE_Got, Sifra_OE_Sur, Reden) VALUES (@Sifra_OE_Got, @Sifra_OE_Sur, @Reden);
