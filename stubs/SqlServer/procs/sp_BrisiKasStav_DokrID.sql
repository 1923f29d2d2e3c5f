-- Stand-in for SQL Server: procedure sp_BrisiKasStav_DokrID @DokrID (BazaKasStav.BrisiKasStavPoDokrId,
-- a-matdok with Konfig Upl_Odma_Dokr_Kasa D: an invoice deleted or printed again): the cash-book
-- entries paid at once for the document (KasStav by DokrId, with their detail lines) go.
DELETE FROM KasStavDetal WHERE KStaID IN (SELECT KStaID FROM KasStav WHERE DokrId = @DokrID);
DELETE FROM KasStav WHERE DokrId = @DokrID;
