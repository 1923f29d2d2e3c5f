-- Stand-in for SQL Server: procedure sp_BrisiStaNeReal_PoDokrId (BazaDokr.BrisiNereal: a document
-- realising an order deleted or saved again): removes the document's undelivered order lines
-- (StaNeReal of @DokrId); returns 0.
DELETE FROM StaNeReal WHERE DokrId = @DokrId;
