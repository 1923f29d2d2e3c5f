-- Stand-in for SQL Server: procedure sp_PodigniRabNalSoID, a work order's unit and number by its ID.
SELECT Sifra_OeRab, Broj_RabN FROM RabNal WHERE RabNalID = @RabNalID;
