-- Stand-in for SQL Server: procedure sp_DajKatStatusBezProd @Sifra_KatStatus OUTPUT, @ImeKatStatus
-- OUTPUT (MaskDokRabNal, a-treb-proiz / a-priem-proiz "prevzemi od rabotni nalog": the status the
-- taken-over items get): the first catalogue status under which goods may not be sold
-- (KatStatus.MozeProdazba N); none leaves both NULL.
SELECT Sifra_KatStatus, ImeKatStatus FROM KatStatus WHERE MozeProdazba = 'N' ORDER BY Sifra_KatStatus LIMIT 1;
