-- Stand-in for SQL Server: procedure sp_Zatvori_RabNal @Sifra_oeRab, @Broj_RabN, @Datum_Zatv
-- (BazaRabN.ZatvoriRabNal: the service work orders' overview, a row of phase 4 → "zatvori"): the
-- closing date of that unit's work order of that number.
UPDATE RabNal SET Datum_Zatv = @Datum_Zatv WHERE Sifra_oeRab = @Sifra_oeRab AND Broj_RabN = @Broj_RabN;
