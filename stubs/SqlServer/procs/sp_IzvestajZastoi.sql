-- Stand-in for SQL Server: procedure sp_IzvestajZastoi, the downtime report (a-izvzastoi,
-- IzvMater.PregIzvZastoi): every downtime row of the unit (all units when NULL) between the dates,
-- with the names of its machine, operation, reason, line, worker and shift.
SELECT z.Sifra_OE, o.ImeOrg, date(z.Datum_Vreme) AS Datum, z.Sifra_Smena, s.Ime_Smena, z.Sifra_Rab, r.ImeRab, z.Br_RabNal,
    z.Sifra_Linija, l.ImeLinija, z.Sifra_Mas, m.ImeMas, z.Sifra_Op, p.ImeOp, z.Sifra_PZ, c.ImePZ, z.Casovi, z.Komentar
FROM Zastoi z LEFT JOIN OrgEd o ON o.Sifra_OE = z.Sifra_OE LEFT JOIN Smeni s ON CAST(s.Sifra_Smena AS INT) = z.Sifra_Smena
    LEFT JOIN Rabotnik r ON r.Sifra_Rab = z.Sifra_Rab LEFT JOIN Linii l ON l.Sifra_Linija = z.Sifra_Linija
    LEFT JOIN Masini m ON m.Sifra_Mas = z.Sifra_Mas LEFT JOIN OperaciiNaMasini p ON p.Sifra_Op = z.Sifra_Op
    LEFT JOIN PriciniZaZastoj c ON c.Sifra_PZ = z.Sifra_PZ
WHERE (@Sifra_OE IS NULL OR z.Sifra_OE = @Sifra_OE) AND date(z.Datum_Vreme) BETWEEN date(@Datum_Od) AND date(@Datum_Do)
ORDER BY z.Datum_Vreme, z.Sifra_Smena, z.ZastojID;
