-- Stand-in for SQL Server: procedure sp_ZacuvajSSCC (with Konfig dalisscc: a-magstavr's warehouse items
-- and the work orders' documents whose item opens a new pallet, BazaMagStavr/BazaDokRabNal.ZacuvajSSCC;
-- ObrSSCCGenerirajPecati's generated marks): the pallet mark @SSCC_Oznaka is kept in SSCC with its state
-- @Upotreben ('' on a document, 'N' generated and not yet used), replacing an earlier state of that mark.
INSERT OR REPLACE INTO SSCC (SSCC_Oznaka, Upotreben, Datum, Sifra_Oper)
VALUES (@SSCC_Oznaka, @Upotreben, datetime('now', 'localtime'), @suser_sname);
