-- Stand-in for SQL Server: procedure SP_BrisiRabNal_Zap (BazaZapPrerab.ParamBrisi: a-zprerab with
-- Konfig rabnal_gen_zap D, a processing record deleted; its documents go by their own deletes):
-- removes RabNal_Zap's record @RabNalID.
DELETE FROM RabNal_Zap WHERE RabNalID = @RabNalID;
