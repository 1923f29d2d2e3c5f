-- Stand-in for SQL Server: procedure sp_BrisiStaRabNalVelicBoja (Konfig daliboivel D: BazaRabN.DodBrs, a
-- work order saved again or deleted): deletes the colour and size lines of work order @RabNalID.
DELETE FROM StaRabNalPelveLin WHERE RabNalID = @RabNalID;
