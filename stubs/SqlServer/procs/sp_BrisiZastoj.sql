-- Stand-in for SQL Server: procedure sp_BrisiZastoj, deletes the downtime rows of one unit, day,
-- shift, worker and work order (before they are written again, and the screen's delete).
DELETE FROM Zastoi WHERE Sifra_OE = @Sifra_OE AND date(Datum_Vreme) = date(@Datum_Vreme) AND Sifra_Smena = @Sifra_Smena
    AND Sifra_Rab = @Sifra_Rab AND Br_RabNal = @Br_RabNal;
