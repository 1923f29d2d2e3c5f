-- Stand-in for SQL Server: procedure sp_ZacuvajRabNalIzrab @RabNalID, @Sifra_Rab, @Datum, @Operacija,
-- @RabCasovi, @CenaCas (BazaRabN.CistoDodatnoNov with Konfig zemjod: a-servis_rn_priem's hours
-- panel saved): one row of labour hours of the work order.
INSERT INTO RabNalIzrab (RabNalID, Sifra_Rab, Datum, Operacija, RabCasovi, CenaCas)
VALUES (@RabNalID, @Sifra_Rab, @Datum, @Operacija, @RabCasovi, @CenaCas);
