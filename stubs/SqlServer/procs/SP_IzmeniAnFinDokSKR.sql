-- Stand-in for SQL Server: procedure SP_IzmeniAnFinDokSKR, the short edit of a stored financial
-- document by @ANID (BazaFinDok.ParamIzm with IzmeniSkrateno D: ObrZatvFin's closing of open items).
-- What is paid on it is kept in Zatv (written after this by sp_ZacuvajZatv), so only the operator
-- of the change is stored here.
UPDATE ANFINDOK SET Sifra_OpIz = @Sifra_OpIz WHERE AnID = @ANID;
