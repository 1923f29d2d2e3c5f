-- Stand-in for SQL Server: procedure sp_PodigniFKlucDet @Sifra_Kluc (BazaFKluc.PodigniDodatno, after
-- sp_PodigniFKluc): the lines of a financial key from FKlucDet, in their order.
SELECT Tip_Podatok, Sifra_Podatok, Procent_Kluc, ZabelKluc FROM FKlucDet
WHERE Sifra_Kluc = CAST(@Sifra_Kluc AS INTEGER) ORDER BY Rbr;
