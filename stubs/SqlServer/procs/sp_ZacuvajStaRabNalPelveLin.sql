-- Stand-in for SQL Server: procedure sp_ZacuvajStaRabNalPelveLin (Konfig daliboivel D: a-otv-rabnal's save,
-- BazaRabN.CistoDodatnoNov): stores one line of work order @RabNalID by colour @Sifra_Boja and size
-- @Sifra_Velic with its quantity @Kolic, linked to the order's item @SRNID (StaRabNalPelveLin).
INSERT INTO StaRabNalPelveLin (RabNalID, SRNID, Sifra_Boja, Sifra_Velic, Kolic)
VALUES (@RabNalID, @SRNID, @Sifra_Boja, @Sifra_Velic, @Kolic);
