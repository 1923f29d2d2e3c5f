-- Stand-in for SQL Server: procedure sp_PreglRabNalozi_Gen (frmSelektRabNalGen's pick-list of the
-- general work orders: a-zprerab with Konfig rabnal_gen_zap D on opening, the work orders' documents
-- with Konfig rabnal_gen): every unit's open work order (RabNal without a closing date), with its
-- id and production process.
SELECT Sifra_oeRab AS Sifra_OERab, Broj_RabN, Datum_Otv, IFNULL(Opis, '') AS Opis, RabNalID AS RabNalId, Sifra_PProces
FROM RabNal WHERE Datum_Zatv IS NULL ORDER BY Sifra_oeRab, Broj_RabN;
