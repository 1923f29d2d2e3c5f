-- Stand-in for SQL Server: procedure sp_PodigniZastoi, the downtime rows booked on one unit, day,
-- shift, worker and work order (BazaZastoi: Smesti reads the key, PodigniDodatno each row with the
-- names of its machine, operation, reason and line).
SELECT z.Sifra_OE, z.Datum_Vreme AS Datum_Vreme_Vreme, z.Sifra_Smena, z.Sifra_Rab, z.Br_RabNal,
    z.Sifra_Mas, m.ImeMas, z.Sifra_Op, o.ImeOp, z.Sifra_PZ, p.ImePZ, z.Sifra_Linija, l.ImeLinija, z.Casovi, z.Komentar
FROM Zastoi z LEFT JOIN Masini m ON m.Sifra_Mas = z.Sifra_Mas LEFT JOIN OperaciiNaMasini o ON o.Sifra_Op = z.Sifra_Op
    LEFT JOIN PriciniZaZastoj p ON p.Sifra_PZ = z.Sifra_PZ LEFT JOIN Linii l ON l.Sifra_Linija = z.Sifra_Linija
WHERE z.Sifra_OE = @Sifra_OE AND date(z.Datum_Vreme) = date(@Datum_Vreme) AND z.Sifra_Smena = @Sifra_Smena
    AND z.Sifra_Rab = @Sifra_Rab AND z.Br_RabNal = @Br_RabNal
ORDER BY z.ZastojID;
