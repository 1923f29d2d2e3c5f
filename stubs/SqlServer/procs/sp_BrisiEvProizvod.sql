-- Stand-in for SQL Server: procedure sp_BrisiEvProizvod @DokrId (BazaDokRabNal.BrisiImaseEv,
-- a-treb-proiz / a-priem-proiz: a document with production records changed or deleted): its
-- records (EvProizvod) go.
DELETE FROM EvProizvod WHERE DokrId = @DokrId;
