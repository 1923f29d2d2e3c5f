-- Stand-in for SQL Server: procedure sp_DajSmeniNaDatum (a-pec_rabnal's shift report "on a date",
-- PodgRabNalog.NajdiBrojSmeni): the shifts and the work orders that have work-order documents
-- (DokRabNal) of unit @Sifra_Oe dated @Datum, one row a shift and order (shift first, then the
-- order's number Broj_RabN), as the screen reads them by position.
SELECT DISTINCT d.Sifra_Smena AS Smena, r.Broj_RabN
FROM DokRabNal d JOIN RabNal r ON r.RabNalID = d.RabNalID
WHERE d.Sifra_Oe = CAST(@Sifra_Oe AS INT) AND date(d.Datum_Dok) = date(@Datum) AND d.Sifra_Smena IS NOT NULL
ORDER BY d.Sifra_Smena, r.Broj_RabN;
