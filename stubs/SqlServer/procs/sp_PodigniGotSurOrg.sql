-- Stand-in for SQL Server: procedure sp_PodigniGotSurOrg (a-gotovsurovorg, BazaGotSurOrg): the units
-- whose stock of materials a selling unit uses, in their order.
SELECT g.Sifra_OE_Got, g.Sifra_OE_Sur, o.ImeOrg, g.Reden FROM GotovSurovOrg g LEFT JOIN OrgEd o ON o.Sifra_OE = g.Sifra_OE_Sur
WHERE g.Sifra_OE_Got = @Sifra_OE_Got ORDER BY g.Reden;
