-- Stand-in for SQL Server: procedure SP_NajdiPoslNar @Sifra_Oe, @Sifra_Nar, @Broj_Nar OUTPUT (UnvMater.NajdiPoslNar;
-- a-matdok's "from order" with Konfig narpolokac D on a document collecting a shop's sales proposes
-- it): the highest order number of the unit and order type (Naracki), 0 when it has none.
SELECT COALESCE(MAX(Broj_nar), 0) AS Broj_Nar FROM Naracki
WHERE Sifra_oe = CAST(@Sifra_Oe AS INTEGER) AND Sifra_nar = CAST(@Sifra_Nar AS INTEGER);
