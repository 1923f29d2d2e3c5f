-- Stand-in for SQL Server: procedure sp_Anal_1450_1451 @Datum_Od, @Datum_Do, @DatVal_Od, @DatVal_Do,
-- @Nalogodavac, @Banka, @BrOd, @BrDo (IzvFin.Analitika1450, a-anal_1450): the stored payment orders
-- abroad (Doznaki), each filter applied only when given; the entry date is the order's Datum, the
-- due date its Dat_Dosp, the amount the sum of its five lines.
SELECT d.Broj_Doznaka, d.Datum, d.Dat_Dosp, d.Sif_Nalogodav, d.Ime1Nalog, d.Sif_Banka, d.Ime1Banka,
       d.Vo_Korist, d.Koja_Banka, d.KojaVal, d.Nalog_Opis,
       IFNULL(d.Izn_Val1, 0) + IFNULL(d.Izn_Val2, 0) + IFNULL(d.Izn_Val3, 0) + IFNULL(d.Izn_Val4, 0) + IFNULL(d.Izn_Val5, 0) AS Iznos
FROM Doznaki d
WHERE (@Datum_Od IS NULL OR d.Datum >= @Datum_Od) AND (@Datum_Do IS NULL OR d.Datum < @Datum_Do)
  AND (@DatVal_Od IS NULL OR d.Dat_Dosp >= @DatVal_Od) AND (@DatVal_Do IS NULL OR d.Dat_Dosp < @DatVal_Do)
  AND (@Nalogodavac IS NULL OR d.Sif_Nalogodav = @Nalogodavac) AND (@Banka IS NULL OR d.Sif_Banka = @Banka)
  AND (@BrOd IS NULL OR d.Broj_Doznaka >= @BrOd) AND (@BrDo IS NULL OR d.Broj_Doznaka <= @BrDo)
ORDER BY d.Broj_Doznaka;
